/*
 * Callback signature receiving one PdfConversion and returning nothing.
 */
namespace Select.Pdf
{
    internal delegate void ItemCallbackHandler(PdfConversion e);
}
