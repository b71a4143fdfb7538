/*
 * Converts option values one enum at a time between the SelectPdf public enums and the engine's
 * own enums, such as ClipOptions, StandardFont and DockSide. It also turns a DocumentOptions value
 * into a structure tag name string taken from PdfConst. Every method is a static switch that keeps
 * no state, so calls need no order and never affect one another. Most settings come as a From/To
 * pair whose named cases pair the same members, so a named value converted out and back comes home
 * unchanged. A value a switch does not name, such as an integer cast to the enum, falls back to a
 * fixed default, apart from the negative rotation shift and the PDF/A-3 exception described below.
 */
using System;
using System.Collections.Generic;


/// <summary>
/// Holds no fields, so any method can be called at any time without creating or preparing an
/// instance.
/// </summary>
internal sealed class EnumMapper
{
    // PdfPageOrientation
    public static ClipOptions FromLibraryPageOrientation(SelectPdf.PdfPageOrientation mode)
    {
        // Portrait is both a named case and the fallback, so an undefined orientation value yields
        // a portrait page rather than an error.
        switch (mode)
        {
            case SelectPdf.PdfPageOrientation.Portrait:
                return ClipOptions.Portrait;

            case SelectPdf.PdfPageOrientation.Landscape:
                return ClipOptions.Landscape;

            default:
                return ClipOptions.Portrait;
        }
    }

    /// <summary>
    /// Inverse of FromLibraryPageOrientation; both named cases pair one to one, so Landscape
    /// converted in and back out is still Landscape.
    /// </summary>
    public static SelectPdf.PdfPageOrientation ToLibraryPageOrientation(ClipOptions mode)
    {
        switch (mode)
        {
            case ClipOptions.Portrait:
                return SelectPdf.PdfPageOrientation.Portrait;

            case ClipOptions.Landscape:
                return SelectPdf.PdfPageOrientation.Landscape;

            // An unnamed engine orientation becomes Portrait, matching the fallback of the other
            // direction.
            default:
                return SelectPdf.PdfPageOrientation.Portrait;
        }
    }

    // PdfBookmarkStyle
    public static BookmarkFontStyle FromLibraryBookmarkStyle(SelectPdf.PdfBookmarkStyle mode)
    {
        // Only the three single styles are matched; any other value, including an integer with no
        // named member, becomes Normal.
        switch (mode)
        {
            case SelectPdf.PdfBookmarkStyle.Normal:
                return BookmarkFontStyle.Normal;

            case SelectPdf.PdfBookmarkStyle.Italic:
                return BookmarkFontStyle.Italic;

            case SelectPdf.PdfBookmarkStyle.Bold:
                return BookmarkFontStyle.Bold;

            default:
                return BookmarkFontStyle.Normal;
        }
    }

    /// <summary>
    /// Inverse of FromLibraryBookmarkStyle with the same three pairs and the same Normal fallback,
    /// so a named style survives a round trip.
    /// </summary>
    public static SelectPdf.PdfBookmarkStyle ToLibraryBookmarkStyle(BookmarkFontStyle mode)
    {
        switch (mode)
        {
            case BookmarkFontStyle.Normal:
                return SelectPdf.PdfBookmarkStyle.Normal;

            case BookmarkFontStyle.Italic:
                return SelectPdf.PdfBookmarkStyle.Italic;

            case BookmarkFontStyle.Bold:
                return SelectPdf.PdfBookmarkStyle.Bold;

            default:
                return SelectPdf.PdfBookmarkStyle.Normal;
        }
    }

    // PdfStandardFont
    public static StandardFont FromLibraryStandardFont(SelectPdf.PdfStandardFont mode)
    {
        // Fifteen named fonts, Custom included, pass straight across by matching names. Any
        // unnamed value falls back to Helvetica, not to Custom or the first listed font.
        switch (mode)
        {
            case SelectPdf.PdfStandardFont.Courier:
                return StandardFont.Courier;

            case SelectPdf.PdfStandardFont.CourierBold:
                return StandardFont.CourierBold;

            case SelectPdf.PdfStandardFont.CourierBoldOblique:
                return StandardFont.CourierBoldOblique;

            case SelectPdf.PdfStandardFont.CourierOblique:
                return StandardFont.CourierOblique;

            case SelectPdf.PdfStandardFont.Custom:
                return StandardFont.Custom;

            case SelectPdf.PdfStandardFont.Helvetica:
                return StandardFont.Helvetica;

            case SelectPdf.PdfStandardFont.HelveticaBold:
                return StandardFont.HelveticaBold;

            case SelectPdf.PdfStandardFont.HelveticaOblique:
                return StandardFont.HelveticaOblique;

            case SelectPdf.PdfStandardFont.HelveticaBoldOblique:
                // The one case where the engine member name differs from the library name. The
                // reverse switch must use the same member HelvetivaBoldOblique, or this font would
                // stop surviving a round trip.
                return StandardFont.HelvetivaBoldOblique;

            case SelectPdf.PdfStandardFont.Symbol:
                return StandardFont.Symbol;

            case SelectPdf.PdfStandardFont.TimesBold:
                return StandardFont.TimesBold;

            case SelectPdf.PdfStandardFont.TimesBoldItalic:
                return StandardFont.TimesBoldItalic;

            case SelectPdf.PdfStandardFont.TimesItalic:
                return StandardFont.TimesItalic;

            case SelectPdf.PdfStandardFont.TimesRoman:
                return StandardFont.TimesRoman;

            case SelectPdf.PdfStandardFont.ZapfDingbats:
                return StandardFont.ZapfDingbats;

            default:
                return StandardFont.Helvetica;
        }
    }

    /// <summary>
    /// Inverse of FromLibraryStandardFont. Both switches list the same fifteen pairs, so a named
    /// font converted in and back out is unchanged.
    /// </summary>
    public static SelectPdf.PdfStandardFont ToLibraryStandardFont(StandardFont mode)
    {
        switch (mode)
        {
            case StandardFont.Courier:
                return SelectPdf.PdfStandardFont.Courier;

            case StandardFont.CourierBold:
                return SelectPdf.PdfStandardFont.CourierBold;

            case StandardFont.CourierBoldOblique:
                return SelectPdf.PdfStandardFont.CourierBoldOblique;

            case StandardFont.CourierOblique:
                return SelectPdf.PdfStandardFont.CourierOblique;

            case StandardFont.Custom:
                return SelectPdf.PdfStandardFont.Custom;

            case StandardFont.Helvetica:
                return SelectPdf.PdfStandardFont.Helvetica;

            case StandardFont.HelveticaBold:
                return SelectPdf.PdfStandardFont.HelveticaBold;

            case StandardFont.HelveticaOblique:
                return SelectPdf.PdfStandardFont.HelveticaOblique;

            // Pairs with the HelveticaBoldOblique case of the forward method; the two members are
            // matched by this case, not by spelling.
            case StandardFont.HelvetivaBoldOblique:
                return SelectPdf.PdfStandardFont.HelveticaBoldOblique;

            case StandardFont.Symbol:
                return SelectPdf.PdfStandardFont.Symbol;

            case StandardFont.TimesBold:
                return SelectPdf.PdfStandardFont.TimesBold;

            case StandardFont.TimesBoldItalic:
                return SelectPdf.PdfStandardFont.TimesBoldItalic;

            case StandardFont.TimesItalic:
                return SelectPdf.PdfStandardFont.TimesItalic;

            case StandardFont.TimesRoman:
                return SelectPdf.PdfStandardFont.TimesRoman;

            case StandardFont.ZapfDingbats:
                return SelectPdf.PdfStandardFont.ZapfDingbats;

            // Helvetica is the fallback in both directions, so an unknown font on either side
            // resolves to the same face.
            default:
                return SelectPdf.PdfStandardFont.Helvetica;
        }
    }

    // PdfStandardCJKFont
    public static CjkFontName FromLibraryCjkFont(SelectPdf.PdfStandardCJKFont mode)
    {
        // Seven CJK fonts map by identical names. An unnamed value falls back to
        // HanyangSystemsGothicMedium, the first listed font, and the reverse method uses the same
        // fallback.
        switch (mode)
        {
            case SelectPdf.PdfStandardCJKFont.HanyangSystemsGothicMedium:
                return CjkFontName.HanyangSystemsGothicMedium;

            case SelectPdf.PdfStandardCJKFont.HanyangSystemsShinMyeongJoMedium:
                return CjkFontName.HanyangSystemsShinMyeongJoMedium;

            case SelectPdf.PdfStandardCJKFont.HeiseiKakuGothicW5:
                return CjkFontName.HeiseiKakuGothicW5;

            case SelectPdf.PdfStandardCJKFont.HeiseiMinchoW3:
                return CjkFontName.HeiseiMinchoW3;

            case SelectPdf.PdfStandardCJKFont.MonotypeHeiMedium:
                return CjkFontName.MonotypeHeiMedium;

            case SelectPdf.PdfStandardCJKFont.MonotypeSungLight:
                return CjkFontName.MonotypeSungLight;

            case SelectPdf.PdfStandardCJKFont.SinoTypeSongLight:
                return CjkFontName.SinoTypeSongLight;

            default:
                return CjkFontName.HanyangSystemsGothicMedium;
        }
    }

    /// <summary>
    /// Inverse of FromLibraryCjkFont. Because the seven pairs and the fallback match, converting
    /// any named CJK font in and back out returns the same font.
    /// </summary>
    public static SelectPdf.PdfStandardCJKFont ToLibraryCjkFont(CjkFontName mode)
    {
        switch (mode)
        {
            case CjkFontName.HanyangSystemsGothicMedium:
                return SelectPdf.PdfStandardCJKFont.HanyangSystemsGothicMedium;

            case CjkFontName.HanyangSystemsShinMyeongJoMedium:
                return SelectPdf.PdfStandardCJKFont.HanyangSystemsShinMyeongJoMedium;

            case CjkFontName.HeiseiKakuGothicW5:
                return SelectPdf.PdfStandardCJKFont.HeiseiKakuGothicW5;

            case CjkFontName.HeiseiMinchoW3:
                return SelectPdf.PdfStandardCJKFont.HeiseiMinchoW3;

            case CjkFontName.MonotypeHeiMedium:
                return SelectPdf.PdfStandardCJKFont.MonotypeHeiMedium;

            case CjkFontName.MonotypeSungLight:
                return SelectPdf.PdfStandardCJKFont.MonotypeSungLight;

            case CjkFontName.SinoTypeSongLight:
                return SelectPdf.PdfStandardCJKFont.SinoTypeSongLight;

            default:
                return SelectPdf.PdfStandardCJKFont.HanyangSystemsGothicMedium;
        }
    }

    // PdfTemplateDocking
    public static DockSide FromLibraryTemplateDocking(SelectPdf.PdfTemplateDocking mode)
    {
        // The library calls the undocked state NotDocked while the engine calls it None. It is
        // also the fallback, so an unknown docking value leaves the template undocked.
        switch (mode)
        {
            case SelectPdf.PdfTemplateDocking.NotDocked:
                return DockSide.None;

            case SelectPdf.PdfTemplateDocking.Left:
                return DockSide.Left;

            case SelectPdf.PdfTemplateDocking.Right:
                return DockSide.Right;

            case SelectPdf.PdfTemplateDocking.Top:
                return DockSide.Top;

            case SelectPdf.PdfTemplateDocking.Bottom:
                return DockSide.Bottom;

            // Fill is passed through as its own case, not treated as any of the four sides.
            case SelectPdf.PdfTemplateDocking.Fill:
                return DockSide.Fill;

            default:
                return DockSide.None;
        }
    }

    /// <summary>
    /// Inverse of FromLibraryTemplateDocking. DockSide.None returns to NotDocked, so the undocked
    /// state survives a round trip, and unknown values end undocked as well.
    /// </summary>
    public static SelectPdf.PdfTemplateDocking ToLibraryTemplateDocking(DockSide mode)
    {
        switch (mode)
        {
            case DockSide.None:
                return SelectPdf.PdfTemplateDocking.NotDocked;

            case DockSide.Left:
                return SelectPdf.PdfTemplateDocking.Left;

            case DockSide.Right:
                return SelectPdf.PdfTemplateDocking.Right;

            case DockSide.Top:
                return SelectPdf.PdfTemplateDocking.Top;

            case DockSide.Bottom:
                return SelectPdf.PdfTemplateDocking.Bottom;

            case DockSide.Fill:
                return SelectPdf.PdfTemplateDocking.Fill;

            default:
                return SelectPdf.PdfTemplateDocking.NotDocked;
        }
    }

    // PdfTemplateAnchoring
    public static AnchorPosition FromLibraryTemplateAnchoring(SelectPdf.PdfTemplateAnchoring mode)
    {
        // Same pattern as docking: NotAnchored on the library side is None on the engine side, and
        // it is the fallback for unnamed values.
        switch (mode)
        {
            case SelectPdf.PdfTemplateAnchoring.NotAnchored:
                return AnchorPosition.None;

            case SelectPdf.PdfTemplateAnchoring.TopLeft:
                return AnchorPosition.TopLeft;

            case SelectPdf.PdfTemplateAnchoring.TopRight:
                return AnchorPosition.TopRight;

            case SelectPdf.PdfTemplateAnchoring.BottomLeft:
                return AnchorPosition.BottomLeft;

            case SelectPdf.PdfTemplateAnchoring.BottomRight:
                return AnchorPosition.BottomRight;

            // Center is a named anchor here, unlike docking, where the middle option is Fill.
            case SelectPdf.PdfTemplateAnchoring.Center:
                return AnchorPosition.Center;

            default:
                return AnchorPosition.None;
        }
    }

    /// <summary>
    /// Inverse of FromLibraryTemplateAnchoring with the same six pairs; None goes back to
    /// NotAnchored.
    /// </summary>
    public static SelectPdf.PdfTemplateAnchoring ToLibraryTemplateAnchoring(AnchorPosition mode)
    {
        switch (mode)
        {
            case AnchorPosition.None:
                return SelectPdf.PdfTemplateAnchoring.NotAnchored;

            case AnchorPosition.TopLeft:
                return SelectPdf.PdfTemplateAnchoring.TopLeft;

            case AnchorPosition.TopRight:
                return SelectPdf.PdfTemplateAnchoring.TopRight;

            case AnchorPosition.BottomLeft:
                return SelectPdf.PdfTemplateAnchoring.BottomLeft;

            case AnchorPosition.BottomRight:
                return SelectPdf.PdfTemplateAnchoring.BottomRight;

            case AnchorPosition.Center:
                return SelectPdf.PdfTemplateAnchoring.Center;

            default:
                return SelectPdf.PdfTemplateAnchoring.NotAnchored;
        }
    }

    // PdfTextHorizontalAlign
    public static TextAlignment FromLibraryHorizontalAlign(SelectPdf.PdfTextHorizontalAlign mode)
    {
        // The library Default alignment becomes TextAlignment.None, which the reverse method turns
        // back into Default, so "no explicit alignment" survives a round trip. Unknown values also
        // land on None.
        switch (mode)
        {
            case SelectPdf.PdfTextHorizontalAlign.Default:
                return TextAlignment.None;

            case SelectPdf.PdfTextHorizontalAlign.Left:
                return TextAlignment.Left;

            case SelectPdf.PdfTextHorizontalAlign.Right:
                return TextAlignment.Right;

            case SelectPdf.PdfTextHorizontalAlign.Center:
                return TextAlignment.Center;

            case SelectPdf.PdfTextHorizontalAlign.Justify:
                return TextAlignment.Justify;

            default:
                return TextAlignment.None;
        }
    }

    /// <summary>
    /// Inverse of FromLibraryHorizontalAlign. Justify is a named case both ways; anything unnamed
    /// becomes Default.
    /// </summary>
    public static SelectPdf.PdfTextHorizontalAlign ToLibraryHorizontalAlign(TextAlignment mode)
    {
        switch (mode)
        {
            case TextAlignment.None:
                return SelectPdf.PdfTextHorizontalAlign.Default;

            case TextAlignment.Left:
                return SelectPdf.PdfTextHorizontalAlign.Left;

            case TextAlignment.Right:
                return SelectPdf.PdfTextHorizontalAlign.Right;

            case TextAlignment.Center:
                return SelectPdf.PdfTextHorizontalAlign.Center;

            case TextAlignment.Justify:
                return SelectPdf.PdfTextHorizontalAlign.Justify;

            default:
                return SelectPdf.PdfTextHorizontalAlign.Default;
        }
    }

    // PdfTextVerticalAlign
    public static TextVAlign FromLibraryVerticalAlign(SelectPdf.PdfTextVerticalAlign mode)
    {
        // Top is both a named case and the fallback, so after conversion an unknown value cannot
        // be told apart from a real Top.
        switch (mode)
        {
            case SelectPdf.PdfTextVerticalAlign.Top:
                return TextVAlign.Top;

            case SelectPdf.PdfTextVerticalAlign.Middle:
                return TextVAlign.Middle;

            case SelectPdf.PdfTextVerticalAlign.Bottom:
                return TextVAlign.Bottom;

            default:
                return TextVAlign.Top;
        }
    }

    /// <summary>
    /// Inverse of FromLibraryVerticalAlign with the same three pairs and the same Top fallback.
    /// </summary>
    public static SelectPdf.PdfTextVerticalAlign ToLibraryVerticalAlign(TextVAlign mode)
    {
        switch (mode)
        {
            case TextVAlign.Top:
                return SelectPdf.PdfTextVerticalAlign.Top;

            case TextVAlign.Middle:
                return SelectPdf.PdfTextVerticalAlign.Middle;

            case TextVAlign.Bottom:
                return SelectPdf.PdfTextVerticalAlign.Bottom;

            default:
                return SelectPdf.PdfTextVerticalAlign.Top;
        }
    }
    
    // PdfColorSpace
    public static ColorSpaceKind FromLibraryColorSpace(SelectPdf.PdfColorSpace mode)
    {
        // RGB, CMYK and GrayScale map by identical names. An unknown colour space is treated as
        // RGB in both directions.
        switch (mode)
        {
            case SelectPdf.PdfColorSpace.RGB:
                return ColorSpaceKind.RGB;

            case SelectPdf.PdfColorSpace.CMYK:
                return ColorSpaceKind.CMYK;

            case SelectPdf.PdfColorSpace.GrayScale:
                return ColorSpaceKind.GrayScale;

            default:
                return ColorSpaceKind.RGB;
        }
    }

    /// <summary>
    /// Inverse of FromLibraryColorSpace; a named colour space survives a round trip unchanged.
    /// </summary>
    public static SelectPdf.PdfColorSpace ToLibraryColorSpace(ColorSpaceKind mode)
    {
        switch (mode)
        {
            case ColorSpaceKind.RGB:
                return SelectPdf.PdfColorSpace.RGB;

            case ColorSpaceKind.CMYK:
                return SelectPdf.PdfColorSpace.CMYK;

            case ColorSpaceKind.GrayScale:
                return SelectPdf.PdfColorSpace.GrayScale;

            default:
                return SelectPdf.PdfColorSpace.RGB;
        }
    }

    // PdfPageRotation
    public static PageRotationAngle FromLibraryPageRotation(SelectPdf.PdfPageRotation mode)
    {
        // Each library Rotate_N member maps to the engine DegreeN member for the same angle. Any
        // other value becomes Degree0, so this direction never yields an unnamed angle.
        switch (mode)
        {
            case SelectPdf.PdfPageRotation.Rotate_0:
                return PageRotationAngle.Degree0;

            case SelectPdf.PdfPageRotation.Rotate_90:
                return PageRotationAngle.Degree90;

            case SelectPdf.PdfPageRotation.Rotate_180:
                return PageRotationAngle.Degree180;

            case SelectPdf.PdfPageRotation.Rotate_270:
                return PageRotationAngle.Degree270;

            default:
                return PageRotationAngle.Degree0;
        }
    }

    /// <summary>
    /// Inverse of FromLibraryPageRotation for the four named angles. Only the fallback branch
    /// treats other values specially, by their sign.
    /// </summary>
    public static SelectPdf.PdfPageRotation ToLibraryPageRotation(PageRotationAngle mode)
    {
        switch (mode)
        {
            case PageRotationAngle.Degree0:
                return SelectPdf.PdfPageRotation.Rotate_0;

            case PageRotationAngle.Degree90:
                return SelectPdf.PdfPageRotation.Rotate_90;

            case PageRotationAngle.Degree180:
                return SelectPdf.PdfPageRotation.Rotate_180;

            case PageRotationAngle.Degree270:
                return SelectPdf.PdfPageRotation.Rotate_270;

            default:
                // A negative value is shifted by adding 360, so -90 gives 360 + (-90) = 270 and
                // -270 gives 90. The enum cast does not check that the sum is a named
                // PdfPageRotation member, and a value below -360, such as -450, is still negative
                // (-90) after the shift.
                if ((int)mode < 0)
                    return (SelectPdf.PdfPageRotation)(360 + (int)mode);
                // A non-negative value that is not one of the four named angles, such as 45, is
                // not rounded to the nearest angle but replaced by Rotate_0.
                return SelectPdf.PdfPageRotation.Rotate_0;
        }
    }

    // PdfEncryptionKeySize
    public static EncryptionKeyBits FromLibraryEncryptionKeySize(SelectPdf.PdfEncryptionKeySize mode)
    {
        // Only the 40-bit size is tested. Every other value, including any unnamed one, becomes
        // 128-bit, so 128 bits is the effective default.
        if (mode == SelectPdf.PdfEncryptionKeySize.EncryptKey40Bit)
            return EncryptionKeyBits.Key40Bit;
        else
            return EncryptionKeyBits.Key128Bit;
    }

    /// <summary>
    /// Same rule in reverse: only Key40Bit maps to the 40-bit library size, and everything else
    /// maps to 128-bit. A 40-bit or 128-bit value survives a round trip.
    /// </summary>
    public static SelectPdf.PdfEncryptionKeySize ToLibraryEncryptionKeySize(EncryptionKeyBits mode)
    {
        if (mode == EncryptionKeyBits.Key40Bit)
            return SelectPdf.PdfEncryptionKeySize.EncryptKey40Bit;
        else
            return SelectPdf.PdfEncryptionKeySize.EncryptKey128Bit;
    }

    // PdfDestinationFitMode
    public static DestinationFitKind FromLibraryDestinationFitMode(SelectPdf.PdfDestinationFitMode mode)
    {
        // Library fit modes have descriptive names, while the engine kinds use the PDF destination
        // type names. None becomes XYZ, EntirePage becomes Fit, the bounding-box modes become
        // FitB, FitBH and FitBV, and the whole-page width and height modes become FitH and FitV.
        switch (mode)
        {
            case SelectPdf.PdfDestinationFitMode.None:
                return DestinationFitKind.XYZ;

            case SelectPdf.PdfDestinationFitMode.EntirePage:
                return DestinationFitKind.Fit;

            case SelectPdf.PdfDestinationFitMode.BoundingBox:
                return DestinationFitKind.FitB;

            // Width goes to the H kinds and height to the V kinds, for both the bounding box and
            // the entire page. The inverse uses the same pairing; changing one side alone would
            // swap which dimension a destination fits on a round trip.
            case SelectPdf.PdfDestinationFitMode.BoundingBoxWidth:
                return DestinationFitKind.FitBH;

            case SelectPdf.PdfDestinationFitMode.BoundingBoxHeight:
                return DestinationFitKind.FitBV;

            case SelectPdf.PdfDestinationFitMode.EntirePageWidth:
                return DestinationFitKind.FitH;

            case SelectPdf.PdfDestinationFitMode.EntirePageHeight:
                return DestinationFitKind.FitV;

            // An unknown fit mode becomes XYZ, the same kind that None maps to.
            default:
                return DestinationFitKind.XYZ;
        }
    }

    /// <summary>
    /// Inverse of FromLibraryDestinationFitMode; each of the seven engine kinds returns to its
    /// library mode, and unnamed kinds fall back to None.
    /// </summary>
    public static SelectPdf.PdfDestinationFitMode ToLibraryDestinationFitMode(DestinationFitKind mode)
    {
        switch (mode)
        {
            case DestinationFitKind.XYZ:
                return SelectPdf.PdfDestinationFitMode.None;

            case DestinationFitKind.Fit:
                return SelectPdf.PdfDestinationFitMode.EntirePage;

            case DestinationFitKind.FitB:
                return SelectPdf.PdfDestinationFitMode.BoundingBox;

            case DestinationFitKind.FitBH:
                return SelectPdf.PdfDestinationFitMode.BoundingBoxWidth;

            case DestinationFitKind.FitBV:
                return SelectPdf.PdfDestinationFitMode.BoundingBoxHeight;

            case DestinationFitKind.FitH:
                return SelectPdf.PdfDestinationFitMode.EntirePageWidth;

            case DestinationFitKind.FitV:
                return SelectPdf.PdfDestinationFitMode.EntirePageHeight;

            default:
                return SelectPdf.PdfDestinationFitMode.None;
        }
    }

    // PdfViewerFullScreenExitMode
    public static FullScreenExitKind FromLibraryFullScreenExitMode(SelectPdf.PdfViewerFullScreenExitMode mode)
    {
        // The four exit modes share their names on both sides. UseNone is the fallback, so an
        // unknown value leaves no panel shown on leaving full screen.
        switch (mode)
        {
            case SelectPdf.PdfViewerFullScreenExitMode.UseNone:
                return FullScreenExitKind.UseNone;

            case SelectPdf.PdfViewerFullScreenExitMode.UseOutlines:
                return FullScreenExitKind.UseOutlines;

            case SelectPdf.PdfViewerFullScreenExitMode.UseThumbs:
                return FullScreenExitKind.UseThumbs;

            case SelectPdf.PdfViewerFullScreenExitMode.UseOC:
                return FullScreenExitKind.UseOC;

            default:
                return FullScreenExitKind.UseNone;
        }
    }

    /// <summary>
    /// Inverse of FromLibraryFullScreenExitMode with the same four pairs and the same UseNone
    /// fallback.
    /// </summary>
    public static SelectPdf.PdfViewerFullScreenExitMode ToLibraryFullScreenExitMode(FullScreenExitKind mode)
    {
        switch (mode)
        {
            case FullScreenExitKind.UseNone:
                return SelectPdf.PdfViewerFullScreenExitMode.UseNone;

            case FullScreenExitKind.UseOutlines:
                return SelectPdf.PdfViewerFullScreenExitMode.UseOutlines;

            case FullScreenExitKind.UseThumbs:
                return SelectPdf.PdfViewerFullScreenExitMode.UseThumbs;

            case FullScreenExitKind.UseOC:
                return SelectPdf.PdfViewerFullScreenExitMode.UseOC;

            default:
                return SelectPdf.PdfViewerFullScreenExitMode.UseNone;
        }
    }

    // PdfViewerTextOrder
    public static TextDirection FromLibraryTextOrder(SelectPdf.PdfViewerTextOrder mode)
    {
        // L2R and R2L become the spelled-out LeftToRight and RightToLeft. Left to right is the
        // fallback, so only an explicit R2L produces right-to-left order.
        switch (mode)
        {
            case SelectPdf.PdfViewerTextOrder.L2R:
                return TextDirection.LeftToRight;

            case SelectPdf.PdfViewerTextOrder.R2L:
                return TextDirection.RightToLeft;

            default:
                return TextDirection.LeftToRight;
        }
    }

    /// <summary>
    /// Inverse of FromLibraryTextOrder; the same rule holds, so only RightToLeft yields R2L.
    /// </summary>
    public static SelectPdf.PdfViewerTextOrder ToLibraryTextOrder(TextDirection mode)
    {
        switch (mode)
        {
            case TextDirection.LeftToRight:
                return SelectPdf.PdfViewerTextOrder.L2R;

            case TextDirection.RightToLeft:
                return SelectPdf.PdfViewerTextOrder.R2L;

            default:
                return SelectPdf.PdfViewerTextOrder.L2R;
        }
    }

    // PdfViewerPageLayout
    public static PageLayoutKind FromLibraryPageLayout(SelectPdf.PdfViewerPageLayout mode)
    {
        // The four page layouts map by identical names, and SinglePage is the fallback in both
        // directions.
        switch (mode)
        {
            case SelectPdf.PdfViewerPageLayout.SinglePage:
                return PageLayoutKind.SinglePage;

            case SelectPdf.PdfViewerPageLayout.OneColumn:
                return PageLayoutKind.OneColumn;

            case SelectPdf.PdfViewerPageLayout.TwoColumnLeft:
                return PageLayoutKind.TwoColumnLeft;

            case SelectPdf.PdfViewerPageLayout.TwoColumnRight:
                return PageLayoutKind.TwoColumnRight;

            default:
                return PageLayoutKind.SinglePage;
        }
    }

    /// <summary>
    /// Inverse of FromLibraryPageLayout; a named layout survives a round trip unchanged.
    /// </summary>
    public static SelectPdf.PdfViewerPageLayout ToLibraryPageLayout(PageLayoutKind mode)
    {
        switch (mode)
        {
            case PageLayoutKind.SinglePage:
                return SelectPdf.PdfViewerPageLayout.SinglePage;

            case PageLayoutKind.OneColumn:
                return SelectPdf.PdfViewerPageLayout.OneColumn;

            case PageLayoutKind.TwoColumnLeft:
                return SelectPdf.PdfViewerPageLayout.TwoColumnLeft;

            case PageLayoutKind.TwoColumnRight:
                return SelectPdf.PdfViewerPageLayout.TwoColumnRight;

            default:
                return SelectPdf.PdfViewerPageLayout.SinglePage;
        }
    }

    // PdfViewerPageMode
    public static PageModeKind FromLibraryPageMode(SelectPdf.PdfViewerPageMode mode)
    {
        // The page mode set has six members, including FullScreen and UseAttachments, which the
        // full-screen exit mode lacks. UseNone is the fallback.
        switch (mode)
        {
            case SelectPdf.PdfViewerPageMode.UseNone:
                return PageModeKind.UseNone;

            case SelectPdf.PdfViewerPageMode.UseOutlines:
                return PageModeKind.UseOutlines;

            case SelectPdf.PdfViewerPageMode.UseThumbs:
                return PageModeKind.UseThumbs;

            case SelectPdf.PdfViewerPageMode.FullScreen:
                return PageModeKind.FullScreen;

            case SelectPdf.PdfViewerPageMode.UseOC:
                return PageModeKind.UseOC;

            case SelectPdf.PdfViewerPageMode.UseAttachments:
                return PageModeKind.UseAttachments;

            default:
                return PageModeKind.UseNone;
        }
    }

    /// <summary>
    /// Inverse of FromLibraryPageMode with the same six pairs; anything unnamed becomes UseNone.
    /// </summary>
    public static SelectPdf.PdfViewerPageMode ToLibraryPageMode(PageModeKind mode)
    {
        switch (mode)
        {
            case PageModeKind.UseNone:
                return SelectPdf.PdfViewerPageMode.UseNone;

            case PageModeKind.UseOutlines:
                return SelectPdf.PdfViewerPageMode.UseOutlines;

            case PageModeKind.UseThumbs:
                return SelectPdf.PdfViewerPageMode.UseThumbs;

            case PageModeKind.FullScreen:
                return SelectPdf.PdfViewerPageMode.FullScreen;

            case PageModeKind.UseOC:
                return SelectPdf.PdfViewerPageMode.UseOC;

            case PageModeKind.UseAttachments:
                return SelectPdf.PdfViewerPageMode.UseAttachments;

            default:
                return SelectPdf.PdfViewerPageMode.UseNone;
        }
    }

    // PdfCompressionLevel
    public static CompressionLevelKind FromLibraryCompressionLevel(SelectPdf.PdfCompressionLevel mode)
    {
        // Normal is both a named case and the fallback, so an unknown compression level compresses
        // normally instead of turning compression off.
        switch (mode)
        {
            case SelectPdf.PdfCompressionLevel.NoCompression:
                return CompressionLevelKind.NoCompression;

            case SelectPdf.PdfCompressionLevel.Best:
                return CompressionLevelKind.Best;

            case SelectPdf.PdfCompressionLevel.Normal:
                return CompressionLevelKind.Normal;

            default:
                return CompressionLevelKind.Normal;
        }
    }

    /// <summary>
    /// Inverse of FromLibraryCompressionLevel with the same three pairs and the same Normal
    /// fallback.
    /// </summary>
    public static SelectPdf.PdfCompressionLevel ToLibraryCompressionLevel(CompressionLevelKind mode)
    {
        switch (mode)
        {
            case CompressionLevelKind.NoCompression:
                return SelectPdf.PdfCompressionLevel.NoCompression;

            case CompressionLevelKind.Best:
                return SelectPdf.PdfCompressionLevel.Best;

            case CompressionLevelKind.Normal:
                return SelectPdf.PdfCompressionLevel.Normal;

            default:
                return SelectPdf.PdfCompressionLevel.Normal;
        }
    }

    
    // PdfTaggedTagName
    public static string GetStructureTagName(DocumentOptions mode)
    {
        // Maps a DocumentOptions value to the structure type name string stored in PdfConst. The
        // result is a string, not an enum. An unlisted option gets PdfConst.P, the same as
        // Paragraph.
        switch (mode)
        {
            case DocumentOptions.Document:
                return PdfConst.Document;

            case DocumentOptions.Part:
                return PdfConst.Part;

            // Some options use shorter constant names, such as Section to Sect and Division to
            // Div. Pairs must be matched as listed here, not by spelling.
            case DocumentOptions.Section:
                return PdfConst.Sect;

            case DocumentOptions.Division:
                return PdfConst.Div;

            case DocumentOptions.Paragraph:
                return PdfConst.P;

            // Heading maps to the generic H tag, and Heading1 to Heading6 map to the numbered H1
            // to H6 tags, one each.
            case DocumentOptions.Heading:
                return PdfConst.H;

            case DocumentOptions.Heading1:
                return PdfConst.H1;

            case DocumentOptions.Heading2:
                return PdfConst.H2;

            case DocumentOptions.Heading3:
                return PdfConst.H3;

            case DocumentOptions.Heading4:
                return PdfConst.H4;

            case DocumentOptions.Heading5:
                return PdfConst.H5;

            case DocumentOptions.Heading6:
                return PdfConst.H6;

            case DocumentOptions.Span:
                return PdfConst.Span;

            case DocumentOptions.Figure:
                return PdfConst.Figure;

            // List items use short names: List to L, ListItem to LI, ListBody to LBody and Label
            // to Lbl.
            case DocumentOptions.List:
                return PdfConst.L;

            case DocumentOptions.ListItem:
                return PdfConst.LI;

            case DocumentOptions.ListBody:
                return PdfConst.LBody;

            case DocumentOptions.Label:
                return PdfConst.Lbl;

            case DocumentOptions.Table:
                return PdfConst.Table;

            // Table parts map to TR for rows, TH for header cells and TD for data cells; Table
            // itself keeps its full name.
            case DocumentOptions.TableRow:
                return PdfConst.TR;

            case DocumentOptions.TableHeader:
                return PdfConst.TH;

            case DocumentOptions.TableDataCell:
                return PdfConst.TD;

            case DocumentOptions.Caption:
                return PdfConst.Caption;

            case DocumentOptions.Link:
                return PdfConst.Link;

            case DocumentOptions.Quote:
                return PdfConst.Quote;

            case DocumentOptions.Note:
                return PdfConst.Note;

            case DocumentOptions.Reference:
                return PdfConst.Reference;

            case DocumentOptions.Code:
                return PdfConst.Code;

            // TableOfContents and its items map to TOC and TOCI.
            case DocumentOptions.TableOfContents:
                return PdfConst.TOC;

            case DocumentOptions.TableOfContentsItem:
                return PdfConst.TOCI;

            case DocumentOptions.Form:
                return PdfConst.Form;

            // Unknown options fall back to the paragraph tag, so unrecognised content is still
            // tagged as a paragraph.
            default:
                return PdfConst.P;
        }
    }
    
    // PdfAttachmentRelationship
    public static AttachmentRelation FromLibraryAttachmentRelationship(SelectPdf.PdfAttachmentRelationship mode)
    {
        // Converts the library attachment relation into the engine value; the five relations match
        // by name. Unspecified is the fallback.
        switch (mode)
        {
            case SelectPdf.PdfAttachmentRelationship.Unspecified:
                return AttachmentRelation.Unspecified;

            case SelectPdf.PdfAttachmentRelationship.Source:
                return AttachmentRelation.Source;

            case SelectPdf.PdfAttachmentRelationship.Data:
                return AttachmentRelation.Data;

            case SelectPdf.PdfAttachmentRelationship.Alternative:
                return AttachmentRelation.Alternative;

            case SelectPdf.PdfAttachmentRelationship.Supplement:
                return AttachmentRelation.Supplement;

            default:
                return AttachmentRelation.Unspecified;
        }
    }

    // PdfStandard
    public static PdfConformance FromLibraryStandard(SelectPdf.PdfStandard mode)
    {
        // The generic library names carry a specific conformance level here. PdfA becomes
        // PDF/A-1b, PdfX becomes PDF/X-1a, and PdfA2B becomes Pdf_A_2b.
        switch (mode)
        {
            case SelectPdf.PdfStandard.Full:
                return PdfConformance.Pdf_Full;

            case SelectPdf.PdfStandard.PdfA:
                return PdfConformance.Pdf_A_1b;

            case SelectPdf.PdfStandard.PdfX:
                return PdfConformance.Pdf_X_1a;

            case SelectPdf.PdfStandard.PdfSiqQLevelA:
                return PdfConformance.Pdf_SiqQ_a;

            // The level B engine member is PdfSiqQ_b, without the underscore that Pdf_SiqQ_a has.
            // The inverse method uses the same member, so the pair stays matched.
            case SelectPdf.PdfStandard.PdfSiqQLevelB:
                return PdfConformance.PdfSiqQ_b;

            case SelectPdf.PdfStandard.PdfA2B:
                return PdfConformance.Pdf_A_2b;

            // The three PDF/A-3 variants have no engine counterpart and throw a plain
            // System.Exception. They are the only inputs in this mapper that throw, so callers
            // converting a standard must be ready for it.
            case SelectPdf.PdfStandard.PdfA3A:
            case SelectPdf.PdfStandard.PdfA3U:
            case SelectPdf.PdfStandard.PdfA3B:
                throw new Exception("PdfA3 standards are not supported.");

            // Any other unnamed standard becomes Pdf_Full, so it gives no conformance restriction
            // instead of an error.
            default:
                return PdfConformance.Pdf_Full;
        }
    }

    /// <summary>
    /// Inverse of FromLibraryStandard for the six supported conformances. It never produces a
    /// PDF/A-3 value, so the six named values round trip and nothing else does.
    /// </summary>
    public static SelectPdf.PdfStandard ToLibraryStandard(PdfConformance mode)
    {
        switch (mode)
        {
            case PdfConformance.Pdf_Full:
                return SelectPdf.PdfStandard.Full;

            case PdfConformance.Pdf_A_1b:
                return SelectPdf.PdfStandard.PdfA;

            case PdfConformance.Pdf_X_1a:
                return SelectPdf.PdfStandard.PdfX;

            case PdfConformance.Pdf_SiqQ_a:
                return SelectPdf.PdfStandard.PdfSiqQLevelA;

            case PdfConformance.PdfSiqQ_b:
                return SelectPdf.PdfStandard.PdfSiqQLevelB;

            case PdfConformance.Pdf_A_2b:
                return SelectPdf.PdfStandard.PdfA2B;

            default:
                // An unknown conformance becomes SelectPdf.PdfStandard.Full, matching the Pdf_Full
                // fallback of the other direction.
                return SelectPdf.PdfStandard.Full;
        }
    }
}
