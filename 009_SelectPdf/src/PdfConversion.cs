/*
 * Bundles an HtmlToPdf converter with a PdfDocument and an HtmlToPdfResult. All three are set once
 * in the constructor and are exposed only through getters.
 */
using SelectPdf;

internal sealed class PdfConversion
{
    private HtmlToPdf converter;
    private PdfDocument document;
    private HtmlToPdfResult conversionResult;

    internal PdfConversion(HtmlToPdf htmlConverter, PdfDocument pdfDocument, HtmlToPdfResult result)
    {
        this.converter = htmlConverter;
        this.document = pdfDocument;
        this.conversionResult = result;
    }

    public PdfDocument GetDocument()
    {
        return this.document;
    }

    public HtmlToPdf GetConverter()
    {
        return this.converter;
    }

    public HtmlToPdfResult GetResult()
    {
        return this.conversionResult;
    }
}
