/*
 * Translates a page-size choice into the matching dimensions from PaperSizes through one switch,
 * returning A4 for any value it does not list; it keeps no state, so calls can come in any order.
 */
namespace SelectPdf
{
    internal sealed class PageSizeLookup
    {
        /// <summary>
        /// Returns a System.Drawing.SizeF value, and each case returns at once, so no case falls
        /// through into the next.
        /// </summary>
        public static System.Drawing.SizeF GetPageDimensions(PdfPageSize pageSize)
        {
            switch (pageSize)
            {
                // A4 is listed first and is also the default, so an explicit A4 and any unmatched
                // value give the same result.
                case PdfPageSize.A4:
                    return PaperSizes.A4;
                case PdfPageSize.A0:
                    return PaperSizes.A0;
                case PdfPageSize.A1:
                    return PaperSizes.A1;
                case PdfPageSize.A2:
                    return PaperSizes.A2;
                case PdfPageSize.A3:
                    return PaperSizes.A3;
                case PdfPageSize.A5:
                    return PaperSizes.A5;
                case PdfPageSize.A6:
                    return PaperSizes.A6;
                case PdfPageSize.A7:
                    return PaperSizes.A7;
                case PdfPageSize.A8:
                    return PaperSizes.A8;
                case PdfPageSize.A9:
                    return PaperSizes.A9;
                case PdfPageSize.A10:
                    return PaperSizes.A10;
                case PdfPageSize.B0:
                    return PaperSizes.B0;
                case PdfPageSize.B1:
                    return PaperSizes.B1;
                case PdfPageSize.B2:
                    return PaperSizes.B2;
                case PdfPageSize.B3:
                    return PaperSizes.B3;
                case PdfPageSize.B4:
                    return PaperSizes.B4;
                case PdfPageSize.B5:
                    return PaperSizes.B5;
                case PdfPageSize.Letter:
                    return PaperSizes.Letter;
                // From here on, the enum name and the PaperSizes name differ, so Note maps to
                // Monarch.
                case PdfPageSize.Note:
                    return PaperSizes.Monarch;
                case PdfPageSize.Legal:
                    return PaperSizes.Legal;
                // The Arch sizes map in reverse order, from ArchE to Poster1 down to ArchA to
                // Poster5.
                case PdfPageSize.ArchE:
                    return PaperSizes.Poster1;
                case PdfPageSize.ArchD:
                    return PaperSizes.Poster2;
                case PdfPageSize.ArchC:
                    return PaperSizes.Poster3;
                case PdfPageSize.ArchB:
                    return PaperSizes.Poster4;
                case PdfPageSize.ArchA:
                    return PaperSizes.Poster5;
                // Flsa, HalfLetter and Letter11x17 take the Folio, Statement and Tabloid entries.
                case PdfPageSize.Flsa:
                    return PaperSizes.Folio;
                case PdfPageSize.HalfLetter:
                    return PaperSizes.Statement;
                case PdfPageSize.Letter11x17:
                    return PaperSizes.Tabloid;
                case PdfPageSize.Ledger:
                    return PaperSizes.Ledger;
                // Any value not listed above, including an integer cast to PdfPageSize outside its
                // named members, falls back to A4.
                default:
                    return PaperSizes.A4;
            }
        }
    }
}
