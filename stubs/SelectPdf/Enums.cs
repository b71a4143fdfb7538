// Stand-in for the SelectPdf enumerations that the parts use (values the callers name or store).
namespace SelectPdf
{
    public enum PdfPageSize { A0, A1, A2, A3, A4, A5, Letter, Legal, Ledger, Executive }

    public enum PdfPageOrientation { Portrait = 0, Landscape = 1 }

    public enum HtmlToPdfPageFitMode { NoAdjustment = 0, ShrinkOnly = 1, AutoFit = 2 }

    public enum HtmlToPdfCssMediaType { Screen = 0, Print = 1 }

    /// <summary>Stored settings hold 0 to 2 (the index of their list), so the values stay in that order.</summary>
    public enum PdfCompressionLevel { NoCompression = 0, Normal = 1, Best = 2 }

    public enum PdfStandardFont
    {
        Helvetica = 1, HelveticaBold = 2, HelveticaOblique = 3, HelveticaBoldOblique = 4,
        Courier = 5, CourierBold = 6, CourierOblique = 7, CourierBoldOblique = 8,
        TimesRoman = 9, TimesBold = 10, TimesBoldItalic = 11, TimesItalic = 12,
    }

    public enum PdfTextHorizontalAlign { Default = 0, Center = 2 }

    public enum PdfViewerPageMode { UseNone = 0, UseOutlines = 1 }

    public enum PdfPortfolioViewMode { Details = 0 }

    public enum PdfRasterizerColorSpace { Rgb = 0, GrayScale = 1, Default = Rgb, PdfRasterizerRGB = Rgb }

    public enum TextLayout { Original = 0 }

    /// <summary>Stored settings hold 1 (RC4) or 2 (AES).</summary>
    public enum PdfEncryptionAlgorithm { RC4 = 1, AES = 2 }

    /// <summary>Stored settings hold 1 (40 bits), 2 (128 bits) or 3 (256 bits).</summary>
    public enum PdfEncryptionKeySize { Bit40 = 1, Bit128 = 2, Bit256 = 3 }
}
