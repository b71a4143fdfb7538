/*
 * Produces the text for the canvas's current target, formatted with the mode from GetMode. On a
 * PdfPage4 target the text is the document's current page number. On a PageElement it walks from
 * the element's host dictionary to an array of entries. For each entry whose value under one
 * decoded key equals another decoded string, it searches that entry's kid array for the referenced
 * element's node.
 */
using System;

internal sealed class ObjectNameResolver : NumericModeBase
{
    protected internal override string GetText(PageCanvas canvas)
    {
        PageElement element;

        int itemIndex;
        int kidIndex;
        // Stays null when the target is neither kind or when no kid matches.
        string text = null;

        if (canvas.GetCurrentTarget() is PdfPage4)
        {
            text = NumberingFormatter.FormatNumber(ReferenceResolver.GetJv(canvas).GetDocument().GetPageNumber(), GetMode());
        }
        else if (canvas.GetCurrentTarget() is PageElement)
        {
            ObjectArray2 kids;

            PageElement target = ReferenceResolver.GetCff(canvas);
            element = canvas.GetCurrentTarget() as PageElement;
            element.GetHost();
            ObjectArray2 items;

            PropertyBag3 entry;

            PropertyBag3 hostDictionary = element.GetHost().GetDictionary();
            items = (element.GetDocument().ResolveObject(hostDictionary.GetValue(StringResolver.Decode(-75619008))) as PropertyBag3).GetValue(StringResolver.Decode(-75619268)) as ObjectArray2;
            for (itemIndex = 0; itemIndex < items.GetCount(); itemIndex++)
            {
                new ValueReference(element);
                entry = (items[itemIndex] as ValueReference).GetValue() as PropertyBag3;
                if (entry.GetValue(StringResolver.Decode(-75527449)).ToString() == StringResolver.Decode(-75570385))
                {
                    kids = element.GetDocument().ResolveObject(entry.GetValue(StringResolver.Decode(-75619268))) as ObjectArray2;
                    for (kidIndex = 0; kidIndex < kids.GetCount(); kidIndex++)
                    {
                        ValueReference reference = kids[kidIndex] as ValueReference;
                        // No break follows a match, so the last matching entry wins; the value
                        // written is the kid array's count, not the kid's position, e.g. a match
                        // in a five-kid array yields 5.
                        if ((target.GetDocument().ResolveObject(reference) as PropertyBag3).Equals(target.GetDocumentNode()))
                        {
                            text = NumberingFormatter.FormatNumber(kids.GetCount(), GetMode());
                        }
                    }
                }
            }
        }
        return text;
    }
}
