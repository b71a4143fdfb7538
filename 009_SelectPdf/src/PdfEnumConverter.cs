/// <summary>
/// Translates setting values between the public enums (page, font, layout, colour, annotation,
/// viewer, compression, security and conformance) and the matching internal enums. Each setting has
/// a pair of static methods: a ToLocal method converts inward, and a ToPdf method, or a
/// System.Drawing method, converts outward. No method keeps state or calls another member of the
/// class, so the conversions can run in any order and at any time. Every switch or if chain lists
/// the known members and ends in a fixed fallback, so a number cast into an enum without a matching
/// member becomes a default value instead of raising an exception. One extra method turns a
/// structure tag kind into its tag name string. Another pair derives two different conformance
/// values from the same public standard.
/// </summary>
internal sealed class PdfEnumConverter
{
    /// <summary>
    /// Tests only for Landscape. Portrait, and any cast number that names no member, both become
    /// Portrait, so this method never returns anything but those two values.
    /// </summary>
    public static LocalPageOrientation ToLocalPageOrientation(SelectPdf.PdfPageOrientation input)
    {
        if (input == SelectPdf.PdfPageOrientation.Landscape)
        {
            // Landscape is the only input that reaches this return; every other path goes to the
            // Portrait return below.
            return LocalPageOrientation.Landscape;
        }
        return LocalPageOrientation.Portrait;
    }

    /// <summary>
    /// Inverse of ToLocalPageOrientation. Landscape and Portrait survive a round trip through both
    /// methods unchanged, and any other local value comes back as Portrait.
    /// </summary>
    public static SelectPdf.PdfPageOrientation ToPdfPageOrientation(LocalPageOrientation input)
    {
        if (input == LocalPageOrientation.Landscape)
        {
            return SelectPdf.PdfPageOrientation.Landscape;
        }
        return SelectPdf.PdfPageOrientation.Portrait;
    }

    /// <summary>
    /// Names all three public styles, even though the Normal case and the fallback return the same
    /// member. C# does not require a switch on an enum to be exhaustive, so a style added later
    /// without a case here would come back as Normal and the compiler would not report it.
    /// </summary>
    public static LocalBookmarkStyle ToLocalBookmarkStyle(SelectPdf.PdfBookmarkStyle input)
    {
        switch (input)
        {
            case SelectPdf.PdfBookmarkStyle.Bold:
                return LocalBookmarkStyle.Bold;
            case SelectPdf.PdfBookmarkStyle.Italic:
                return LocalBookmarkStyle.Italic;
            case SelectPdf.PdfBookmarkStyle.Normal:
                return LocalBookmarkStyle.Normal;
        }
        // Reached only by values outside the three cases. For example, (PdfBookmarkStyle)99
        // returns Normal.
        return LocalBookmarkStyle.Normal;
    }

    /// <summary>
    /// Exact inverse of ToLocalBookmarkStyle. Bold, Italic and Normal round-trip unchanged, so a
    /// member added to either enum needs a case in both methods to keep the pair symmetric.
    /// </summary>
    public static SelectPdf.PdfBookmarkStyle ToPdfBookmarkStyle(LocalBookmarkStyle input)
    {
        switch (input)
        {
            case LocalBookmarkStyle.Bold:
                return SelectPdf.PdfBookmarkStyle.Bold;
            case LocalBookmarkStyle.Italic:
                return SelectPdf.PdfBookmarkStyle.Italic;
            case LocalBookmarkStyle.Normal:
                return SelectPdf.PdfBookmarkStyle.Normal;
        }
        // Any local value outside the three cases becomes the public Normal style, just as in the
        // inward direction.
        return SelectPdf.PdfBookmarkStyle.Normal;
    }

    /// <summary>
    /// Maps each of the fifteen public standard faces to the StandardFontFace member with the same
    /// role. Custom is passed through as Custom; this method does not resolve it into a real font.
    /// </summary>
    public static StandardFontFace ToLocalStandardFont(SelectPdf.PdfStandardFont input)
    {
        switch (input)
        {
            case SelectPdf.PdfStandardFont.Courier:
                return StandardFontFace.Courier;
            case SelectPdf.PdfStandardFont.CourierBold:
                return StandardFontFace.CourierBold;
            case SelectPdf.PdfStandardFont.CourierBoldOblique:
                return StandardFontFace.CourierBoldOblique;
            case SelectPdf.PdfStandardFont.CourierOblique:
                return StandardFontFace.CourierOblique;
            case SelectPdf.PdfStandardFont.Custom:
                return StandardFontFace.Custom;
            case SelectPdf.PdfStandardFont.Helvetica:
                return StandardFontFace.Helvetica;
            case SelectPdf.PdfStandardFont.HelveticaBold:
                return StandardFontFace.HelveticaBold;
            case SelectPdf.PdfStandardFont.HelveticaOblique:
                return StandardFontFace.HelveticaOblique;
            case SelectPdf.PdfStandardFont.HelveticaBoldOblique:
                // The target member here is HelvetivaBoldOblique. ToPdfStandardFont maps that
                // member back to HelveticaBoldOblique, so this face still round-trips.
                return StandardFontFace.HelvetivaBoldOblique;
            case SelectPdf.PdfStandardFont.Symbol:
                return StandardFontFace.Symbol;
            case SelectPdf.PdfStandardFont.TimesBold:
                return StandardFontFace.TimesBold;
            case SelectPdf.PdfStandardFont.TimesBoldItalic:
                return StandardFontFace.TimesBoldItalic;
            case SelectPdf.PdfStandardFont.TimesItalic:
                return StandardFontFace.TimesItalic;
            case SelectPdf.PdfStandardFont.TimesRoman:
                return StandardFontFace.TimesRoman;
            case SelectPdf.PdfStandardFont.ZapfDingbats:
                return StandardFontFace.ZapfDingbats;
        }
        // Values outside the fifteen cases fall back to Helvetica, not to Custom or to the first
        // listed face. For example, (PdfStandardFont)500 returns Helvetica.
        return StandardFontFace.Helvetica;
    }

    /// <summary>
    /// Inverse of ToLocalStandardFont over the same fifteen members. For every listed face,
    /// converting inward and then back here returns the starting value.
    /// </summary>
    public static SelectPdf.PdfStandardFont ToPdfStandardFont(StandardFontFace input)
    {
        switch (input)
        {
            case StandardFontFace.Courier:
                return SelectPdf.PdfStandardFont.Courier;
            case StandardFontFace.CourierBold:
                return SelectPdf.PdfStandardFont.CourierBold;
            case StandardFontFace.CourierBoldOblique:
                return SelectPdf.PdfStandardFont.CourierBoldOblique;
            case StandardFontFace.CourierOblique:
                return SelectPdf.PdfStandardFont.CourierOblique;
            case StandardFontFace.Custom:
                return SelectPdf.PdfStandardFont.Custom;
            case StandardFontFace.Helvetica:
                return SelectPdf.PdfStandardFont.Helvetica;
            case StandardFontFace.HelveticaBold:
                return SelectPdf.PdfStandardFont.HelveticaBold;
            case StandardFontFace.HelveticaOblique:
                return SelectPdf.PdfStandardFont.HelveticaOblique;
            // Brings the HelvetivaBoldOblique member back to the public HelveticaBoldOblique face,
            // which closes the round trip started in ToLocalStandardFont.
            case StandardFontFace.HelvetivaBoldOblique:
                return SelectPdf.PdfStandardFont.HelveticaBoldOblique;
            case StandardFontFace.Symbol:
                return SelectPdf.PdfStandardFont.Symbol;
            case StandardFontFace.TimesBold:
                return SelectPdf.PdfStandardFont.TimesBold;
            case StandardFontFace.TimesBoldItalic:
                return SelectPdf.PdfStandardFont.TimesBoldItalic;
            case StandardFontFace.TimesItalic:
                return SelectPdf.PdfStandardFont.TimesItalic;
            case StandardFontFace.TimesRoman:
                return SelectPdf.PdfStandardFont.TimesRoman;
            case StandardFontFace.ZapfDingbats:
                return SelectPdf.PdfStandardFont.ZapfDingbats;
        }
        // Uses the same Helvetica fallback as the inward method, so an unknown value gives
        // Helvetica in both directions.
        return SelectPdf.PdfStandardFont.Helvetica;
    }

    /// <summary>
    /// Maps the seven public CJK fonts to CjkFontInfo members of the same name. Callers can rely on
    /// this only for those seven members; any other number takes the fallback.
    /// </summary>
    public static CjkFontInfo ToLocalStandardCjkFont(SelectPdf.PdfStandardCJKFont input)
    {
        switch (input)
        {
            case SelectPdf.PdfStandardCJKFont.HanyangSystemsGothicMedium:
                return CjkFontInfo.HanyangSystemsGothicMedium;
            case SelectPdf.PdfStandardCJKFont.HanyangSystemsShinMyeongJoMedium:
                return CjkFontInfo.HanyangSystemsShinMyeongJoMedium;
            case SelectPdf.PdfStandardCJKFont.HeiseiKakuGothicW5:
                return CjkFontInfo.HeiseiKakuGothicW5;
            case SelectPdf.PdfStandardCJKFont.HeiseiMinchoW3:
                return CjkFontInfo.HeiseiMinchoW3;
            case SelectPdf.PdfStandardCJKFont.MonotypeHeiMedium:
                return CjkFontInfo.MonotypeHeiMedium;
            case SelectPdf.PdfStandardCJKFont.MonotypeSungLight:
                return CjkFontInfo.MonotypeSungLight;
            case SelectPdf.PdfStandardCJKFont.SinoTypeSongLight:
                return CjkFontInfo.SinoTypeSongLight;
        }
        // The fallback is the same member as the first case. After conversion, an unrecognised
        // value cannot be told apart from HanyangSystemsGothicMedium.
        return CjkFontInfo.HanyangSystemsGothicMedium;
    }

    /// <summary>
    /// Inverse of ToLocalStandardCjkFont. All seven named fonts round-trip unchanged, and anything
    /// else becomes HanyangSystemsGothicMedium.
    /// </summary>
    public static SelectPdf.PdfStandardCJKFont ToPdfStandardCjkFont(CjkFontInfo input)
    {
        switch (input)
        {
            case CjkFontInfo.HanyangSystemsGothicMedium:
                return SelectPdf.PdfStandardCJKFont.HanyangSystemsGothicMedium;
            case CjkFontInfo.HanyangSystemsShinMyeongJoMedium:
                return SelectPdf.PdfStandardCJKFont.HanyangSystemsShinMyeongJoMedium;
            case CjkFontInfo.HeiseiKakuGothicW5:
                return SelectPdf.PdfStandardCJKFont.HeiseiKakuGothicW5;
            case CjkFontInfo.HeiseiMinchoW3:
                return SelectPdf.PdfStandardCJKFont.HeiseiMinchoW3;
            case CjkFontInfo.MonotypeHeiMedium:
                return SelectPdf.PdfStandardCJKFont.MonotypeHeiMedium;
            case CjkFontInfo.MonotypeSungLight:
                return SelectPdf.PdfStandardCJKFont.MonotypeSungLight;
            case CjkFontInfo.SinoTypeSongLight:
                return SelectPdf.PdfStandardCJKFont.SinoTypeSongLight;
        }
        return SelectPdf.PdfStandardCJKFont.HanyangSystemsGothicMedium;
    }

    /// <summary>
    /// Maps the six public docking positions to DockSide. The names match except NotDocked, which
    /// becomes DockSide.None.
    /// </summary>
    public static DockSide ToLocalTemplateDocking(SelectPdf.PdfTemplateDocking input)
    {
        switch (input)
        {
            case SelectPdf.PdfTemplateDocking.Bottom:
                return DockSide.Bottom;
            case SelectPdf.PdfTemplateDocking.Fill:
                return DockSide.Fill;
            case SelectPdf.PdfTemplateDocking.Left:
                return DockSide.Left;
            case SelectPdf.PdfTemplateDocking.NotDocked:
                return DockSide.None;
            case SelectPdf.PdfTemplateDocking.Right:
                return DockSide.Right;
            case SelectPdf.PdfTemplateDocking.Top:
                return DockSide.Top;
        }
        // An unknown docking value gives DockSide.None, the same result as NotDocked.
        return DockSide.None;
    }

    /// <summary>
    /// Inverse of ToLocalTemplateDocking. DockSide.None goes back to NotDocked, and the other five
    /// positions keep their names.
    /// </summary>
    public static SelectPdf.PdfTemplateDocking ToPdfTemplateDocking(DockSide input)
    {
        switch (input)
        {
            case DockSide.Bottom:
                return SelectPdf.PdfTemplateDocking.Bottom;
            case DockSide.Fill:
                return SelectPdf.PdfTemplateDocking.Fill;
            case DockSide.Left:
                return SelectPdf.PdfTemplateDocking.Left;
            case DockSide.None:
                return SelectPdf.PdfTemplateDocking.NotDocked;
            case DockSide.Right:
                return SelectPdf.PdfTemplateDocking.Right;
            case DockSide.Top:
                return SelectPdf.PdfTemplateDocking.Top;
        }
        // The fallback matches the None case, so an unrecognised DockSide produces the same value
        // as an explicit None.
        return SelectPdf.PdfTemplateDocking.NotDocked;
    }

    /// <summary>
    /// Maps the six public anchoring choices to Anchor2. NotAnchored becomes Anchor2.None; the four
    /// corners and Center keep their names.
    /// </summary>
    public static Anchor2 ToLocalTemplateAnchoring(SelectPdf.PdfTemplateAnchoring input)
    {
        switch (input)
        {
            case SelectPdf.PdfTemplateAnchoring.BottomLeft:
                return Anchor2.BottomLeft;
            case SelectPdf.PdfTemplateAnchoring.BottomRight:
                return Anchor2.BottomRight;
            case SelectPdf.PdfTemplateAnchoring.Center:
                return Anchor2.Center;
            case SelectPdf.PdfTemplateAnchoring.NotAnchored:
                return Anchor2.None;
            case SelectPdf.PdfTemplateAnchoring.TopLeft:
                return Anchor2.TopLeft;
            case SelectPdf.PdfTemplateAnchoring.TopRight:
                return Anchor2.TopRight;
        }
        // Unknown anchoring values give Anchor2.None, the same as NotAnchored.
        return Anchor2.None;
    }

    /// <summary>
    /// Inverse of ToLocalTemplateAnchoring. Anchor2.None goes back to NotAnchored, and all six
    /// members round-trip unchanged.
    /// </summary>
    public static SelectPdf.PdfTemplateAnchoring ToPdfTemplateAnchoring(Anchor2 input)
    {
        switch (input)
        {
            case Anchor2.BottomLeft:
                return SelectPdf.PdfTemplateAnchoring.BottomLeft;
            case Anchor2.BottomRight:
                return SelectPdf.PdfTemplateAnchoring.BottomRight;
            case Anchor2.Center:
                return SelectPdf.PdfTemplateAnchoring.Center;
            case Anchor2.None:
                return SelectPdf.PdfTemplateAnchoring.NotAnchored;
            case Anchor2.TopLeft:
                return SelectPdf.PdfTemplateAnchoring.TopLeft;
            case Anchor2.TopRight:
                return SelectPdf.PdfTemplateAnchoring.TopRight;
        }
        return SelectPdf.PdfTemplateAnchoring.NotAnchored;
    }

    /// <summary>
    /// Maps the five public horizontal alignments to HorizontalAlign2. Default becomes
    /// HorizontalAlign2.None, and Left, Right, Center and Justify keep their names.
    /// </summary>
    public static HorizontalAlign2 ToLocalTextHorizontalAlign(SelectPdf.PdfTextHorizontalAlign input)
    {
        switch (input)
        {
            case SelectPdf.PdfTextHorizontalAlign.Default:
                return HorizontalAlign2.None;
            case SelectPdf.PdfTextHorizontalAlign.Left:
                return HorizontalAlign2.Left;
            case SelectPdf.PdfTextHorizontalAlign.Right:
                return HorizontalAlign2.Right;
            case SelectPdf.PdfTextHorizontalAlign.Center:
                return HorizontalAlign2.Center;
            case SelectPdf.PdfTextHorizontalAlign.Justify:
                return HorizontalAlign2.Justify;
        }
        // Out-of-range inputs give None, the same as Default, so the pair treats them as having no
        // explicit alignment.
        return HorizontalAlign2.None;
    }

    /// <summary>
    /// Inverse of ToLocalTextHorizontalAlign. HorizontalAlign2.None goes back to Default, which
    /// keeps the Default and None pairing symmetric in both directions.
    /// </summary>
    public static SelectPdf.PdfTextHorizontalAlign ToPdfTextHorizontalAlign(HorizontalAlign2 input)
    {
        switch (input)
        {
            case HorizontalAlign2.None:
                return SelectPdf.PdfTextHorizontalAlign.Default;
            case HorizontalAlign2.Left:
                return SelectPdf.PdfTextHorizontalAlign.Left;
            case HorizontalAlign2.Right:
                return SelectPdf.PdfTextHorizontalAlign.Right;
            case HorizontalAlign2.Center:
                return SelectPdf.PdfTextHorizontalAlign.Center;
            case HorizontalAlign2.Justify:
                return SelectPdf.PdfTextHorizontalAlign.Justify;
        }
        return SelectPdf.PdfTextHorizontalAlign.Default;
    }

    /// <summary>
    /// Maps the public vertical alignments to the EditMode members Bottom, Middle and Top.
    /// </summary>
    public static EditMode ToLocalTextVerticalAlign(SelectPdf.PdfTextVerticalAlign input)
    {
        switch (input)
        {
            case SelectPdf.PdfTextVerticalAlign.Bottom:
                return EditMode.Bottom;
            case SelectPdf.PdfTextVerticalAlign.Middle:
                return EditMode.Middle;
            case SelectPdf.PdfTextVerticalAlign.Top:
                return EditMode.Top;
        }
        // The fallback is Top, the same as the Top case, so unknown values align to the top.
        return EditMode.Top;
    }

    /// <summary>
    /// Inverse of ToLocalTextVerticalAlign. The three positions round-trip unchanged, and an
    /// unmatched EditMode becomes Top.
    /// </summary>
    public static SelectPdf.PdfTextVerticalAlign ToPdfTextVerticalAlign(EditMode input)
    {
        switch (input)
        {
            case EditMode.Bottom:
                return SelectPdf.PdfTextVerticalAlign.Bottom;
            case EditMode.Middle:
                return SelectPdf.PdfTextVerticalAlign.Middle;
            case EditMode.Top:
                return SelectPdf.PdfTextVerticalAlign.Top;
        }
        return SelectPdf.PdfTextVerticalAlign.Top;
    }

    /// <summary>
    /// Maps the public colour spaces RGB, CMYK and GrayScale to ColorMode2 members of the same
    /// name.
    /// </summary>
    public static ColorMode2 ToLocalColorSpace(SelectPdf.PdfColorSpace input)
    {
        switch (input)
        {
            case SelectPdf.PdfColorSpace.RGB:
                return ColorMode2.RGB;
            case SelectPdf.PdfColorSpace.CMYK:
                return ColorMode2.CMYK;
            case SelectPdf.PdfColorSpace.GrayScale:
                return ColorMode2.GrayScale;
        }
        // An unrecognised colour space falls back to RGB. CMYK and GrayScale are returned only
        // when named exactly.
        return ColorMode2.RGB;
    }

    /// <summary>
    /// Inverse of ToLocalColorSpace with the same RGB fallback, so the pair agrees on the default
    /// in both directions.
    /// </summary>
    public static SelectPdf.PdfColorSpace ToPdfColorSpace(ColorMode2 input)
    {
        switch (input)
        {
            case ColorMode2.RGB:
                return SelectPdf.PdfColorSpace.RGB;
            case ColorMode2.CMYK:
                return SelectPdf.PdfColorSpace.CMYK;
            case ColorMode2.GrayScale:
                return SelectPdf.PdfColorSpace.GrayScale;
        }
        return SelectPdf.PdfColorSpace.RGB;
    }

    /// <summary>
    /// Maps the sixteen public blending modes, one to one, to BlendMode members of the same name. A
    /// new mode needs a case here and in ToPdfBlending.
    /// </summary>
    public static BlendMode ToLocalBlending(SelectPdf.PdfBlending input)
    {
        switch (input)
        {
            case SelectPdf.PdfBlending.Normal:
                return BlendMode.Normal;
            case SelectPdf.PdfBlending.Color:
                return BlendMode.Color;
            case SelectPdf.PdfBlending.ColorBurn:
                return BlendMode.ColorBurn;
            case SelectPdf.PdfBlending.ColorDodge:
                return BlendMode.ColorDodge;
            case SelectPdf.PdfBlending.Darken:
                return BlendMode.Darken;
            case SelectPdf.PdfBlending.Difference:
                return BlendMode.Difference;
            case SelectPdf.PdfBlending.Exclusion:
                return BlendMode.Exclusion;
            case SelectPdf.PdfBlending.HardLight:
                return BlendMode.HardLight;
            case SelectPdf.PdfBlending.Hue:
                return BlendMode.Hue;
            case SelectPdf.PdfBlending.Lighten:
                return BlendMode.Lighten;
            case SelectPdf.PdfBlending.Luminosity:
                return BlendMode.Luminosity;
            case SelectPdf.PdfBlending.Multiply:
                return BlendMode.Multiply;
            case SelectPdf.PdfBlending.Overlay:
                return BlendMode.Overlay;
            case SelectPdf.PdfBlending.Saturation:
                return BlendMode.Saturation;
            case SelectPdf.PdfBlending.Screen:
                return BlendMode.Screen;
            case SelectPdf.PdfBlending.SoftLight:
                return BlendMode.SoftLight;
        }
        // Values outside the sixteen cases fall back to Normal, the same as the first case.
        return BlendMode.Normal;
    }

    /// <summary>
    /// Inverse of ToLocalBlending. Every listed mode round-trips unchanged, and unknown BlendMode
    /// values become Normal.
    /// </summary>
    public static SelectPdf.PdfBlending ToPdfBlending(BlendMode input)
    {
        switch (input)
        {
            case BlendMode.Normal:
                return SelectPdf.PdfBlending.Normal;
            case BlendMode.Color:
                return SelectPdf.PdfBlending.Color;
            case BlendMode.ColorBurn:
                return SelectPdf.PdfBlending.ColorBurn;
            case BlendMode.ColorDodge:
                return SelectPdf.PdfBlending.ColorDodge;
            case BlendMode.Darken:
                return SelectPdf.PdfBlending.Darken;
            case BlendMode.Difference:
                return SelectPdf.PdfBlending.Difference;
            case BlendMode.Exclusion:
                return SelectPdf.PdfBlending.Exclusion;
            case BlendMode.HardLight:
                return SelectPdf.PdfBlending.HardLight;
            case BlendMode.Hue:
                return SelectPdf.PdfBlending.Hue;
            case BlendMode.Lighten:
                return SelectPdf.PdfBlending.Lighten;
            case BlendMode.Luminosity:
                return SelectPdf.PdfBlending.Luminosity;
            case BlendMode.Multiply:
                return SelectPdf.PdfBlending.Multiply;
            case BlendMode.Overlay:
                return SelectPdf.PdfBlending.Overlay;
            case BlendMode.Saturation:
                return SelectPdf.PdfBlending.Saturation;
            case BlendMode.Screen:
                return SelectPdf.PdfBlending.Screen;
            case BlendMode.SoftLight:
                return SelectPdf.PdfBlending.SoftLight;
        }
        return SelectPdf.PdfBlending.Normal;
    }

    /// <summary>
    /// Splits on the underlying number of the input. Values at or below Rotate_90 are compared only
    /// with Rotate_0 and Rotate_90, and larger values only with Rotate_180 and Rotate_270. A value
    /// that matches none of the members tested on its branch goes on to the final return.
    /// </summary>
    public static LocalPageRotation ToLocalPageRotation(SelectPdf.PdfPageRotation input)
    {
        if (input <= SelectPdf.PdfPageRotation.Rotate_90)
        {
            if (input == SelectPdf.PdfPageRotation.Rotate_0)
            {
                return LocalPageRotation.Degree0;
            }
            if (input == SelectPdf.PdfPageRotation.Rotate_90)
            {
                return LocalPageRotation.Degree90;
            }
        }
        else
        {
            switch (input)
            {
                case SelectPdf.PdfPageRotation.Rotate_180:
                    return LocalPageRotation.Degree180;
                case SelectPdf.PdfPageRotation.Rotate_270:
                    return LocalPageRotation.Degree270;
            }
        }
        // Shared exit for both branches. Any rotation that matched no tested member becomes
        // Degree0.
        return LocalPageRotation.Degree0;
    }

    /// <summary>
    /// Same two-branch test as ToLocalPageRotation, run on the underlying number of the
    /// LocalPageRotation value. The four named degrees map to Rotate_0, Rotate_90, Rotate_180 and
    /// Rotate_270.
    /// </summary>
    public static SelectPdf.PdfPageRotation ToPdfPageRotation(LocalPageRotation input)
    {
        if (input <= LocalPageRotation.Degree90)
        {
            if (input == LocalPageRotation.Degree0)
            {
                return SelectPdf.PdfPageRotation.Rotate_0;
            }
            if (input == LocalPageRotation.Degree90)
            {
                return SelectPdf.PdfPageRotation.Rotate_90;
            }
        }
        else
        {
            switch (input)
            {
                case LocalPageRotation.Degree180:
                    return SelectPdf.PdfPageRotation.Rotate_180;
                case LocalPageRotation.Degree270:
                    return SelectPdf.PdfPageRotation.Rotate_270;
            }
        }
        // Reached only when no named degree matched, so the result comes from the raw integer of
        // the input.
        int value = (int)input;
        // A non-negative unmatched number, for example 45, gives Rotate_0.
        if (value >= 0)
        {
            return SelectPdf.PdfPageRotation.Rotate_0;
        }
        // A negative unmatched number is shifted up by 360 before the cast. For example, -90
        // becomes 270, which is then returned as a PdfPageRotation.
        return (SelectPdf.PdfPageRotation)(360 + value);
    }

    /// <summary>
    /// Converts a public gradient direction straight into the System.Drawing LinearGradientMode
    /// with the same name.
    /// </summary>
    public static System.Drawing.Drawing2D.LinearGradientMode ToLinearGradientMode(SelectPdf.PdfGradientDirection input)
    {
        switch (input)
        {
            case SelectPdf.PdfGradientDirection.Horizontal:
                return System.Drawing.Drawing2D.LinearGradientMode.Horizontal;
            case SelectPdf.PdfGradientDirection.Vertical:
                return System.Drawing.Drawing2D.LinearGradientMode.Vertical;
            case SelectPdf.PdfGradientDirection.ForwardDiagonal:
                return System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal;
            case SelectPdf.PdfGradientDirection.BackwardDiagonal:
                return System.Drawing.Drawing2D.LinearGradientMode.BackwardDiagonal;
        }
        // Out-of-range directions give Horizontal, the same as the first case.
        return System.Drawing.Drawing2D.LinearGradientMode.Horizontal;
    }

    /// <summary>
    /// Inverse of ToLinearGradientMode. LinearGradientMode has exactly these four members, so the
    /// Horizontal fallback is reached only by numbers cast into the enum.
    /// </summary>
    public static SelectPdf.PdfGradientDirection ToPdfGradientDirection(System.Drawing.Drawing2D.LinearGradientMode input)
    {
        switch (input)
        {
            case System.Drawing.Drawing2D.LinearGradientMode.Horizontal:
                return SelectPdf.PdfGradientDirection.Horizontal;
            case System.Drawing.Drawing2D.LinearGradientMode.Vertical:
                return SelectPdf.PdfGradientDirection.Vertical;
            case System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal:
                return SelectPdf.PdfGradientDirection.ForwardDiagonal;
            case System.Drawing.Drawing2D.LinearGradientMode.BackwardDiagonal:
                return SelectPdf.PdfGradientDirection.BackwardDiagonal;
        }
        return SelectPdf.PdfGradientDirection.Horizontal;
    }

    /// <summary>
    /// Maps the four public line join styles to LocalLineJoinStyle, including Default, which stays
    /// a separate member and is not resolved to a concrete join.
    /// </summary>
    public static LocalLineJoinStyle ToLocalLineJoinStyle(SelectPdf.PdfLineJoinStyle input)
    {
        switch (input)
        {
            case SelectPdf.PdfLineJoinStyle.Default:
                return LocalLineJoinStyle.Default;
            case SelectPdf.PdfLineJoinStyle.BevelJoin:
                return LocalLineJoinStyle.BevelJoin;
            case SelectPdf.PdfLineJoinStyle.MitterJoin:
                return LocalLineJoinStyle.MitterJoin;
            case SelectPdf.PdfLineJoinStyle.RoundJoin:
                return LocalLineJoinStyle.RoundJoin;
        }
        // Unknown join styles become Default, the same as the Default case.
        return LocalLineJoinStyle.Default;
    }

    /// <summary>
    /// Inverse of ToLocalLineJoinStyle. Case order does not affect a switch, so listing BevelJoin
    /// first changes nothing. All four members round-trip unchanged.
    /// </summary>
    public static SelectPdf.PdfLineJoinStyle ToPdfLineJoinStyle(LocalLineJoinStyle input)
    {
        switch (input)
        {
            case LocalLineJoinStyle.BevelJoin:
                return SelectPdf.PdfLineJoinStyle.BevelJoin;
            case LocalLineJoinStyle.Default:
                return SelectPdf.PdfLineJoinStyle.Default;
            case LocalLineJoinStyle.MitterJoin:
                return SelectPdf.PdfLineJoinStyle.MitterJoin;
            case LocalLineJoinStyle.RoundJoin:
                return SelectPdf.PdfLineJoinStyle.RoundJoin;
        }
        return SelectPdf.PdfLineJoinStyle.Default;
    }

    /// <summary>
    /// Maps the four public line cap styles to LocalLineCapStyle. Default is kept as its own
    /// member, not turned into a concrete cap.
    /// </summary>
    public static LocalLineCapStyle ToLocalLineCapStyle(SelectPdf.PdfLineCapStyle input)
    {
        switch (input)
        {
            case SelectPdf.PdfLineCapStyle.Default:
                return LocalLineCapStyle.Default;
            case SelectPdf.PdfLineCapStyle.ButtCap:
                return LocalLineCapStyle.ButtCap;
            case SelectPdf.PdfLineCapStyle.RoundCap:
                return LocalLineCapStyle.RoundCap;
            case SelectPdf.PdfLineCapStyle.ProjectingSquareCap:
                return LocalLineCapStyle.ProjectingSquareCap;
        }
        // Unrecognised cap styles fall back to Default.
        return LocalLineCapStyle.Default;
    }

    /// <summary>
    /// Inverse of ToLocalLineCapStyle. Default, ButtCap, RoundCap and ProjectingSquareCap each
    /// round-trip unchanged.
    /// </summary>
    public static SelectPdf.PdfLineCapStyle ToPdfLineCapStyle(LocalLineCapStyle input)
    {
        switch (input)
        {
            case LocalLineCapStyle.Default:
                return SelectPdf.PdfLineCapStyle.Default;
            case LocalLineCapStyle.ButtCap:
                return SelectPdf.PdfLineCapStyle.ButtCap;
            case LocalLineCapStyle.RoundCap:
                return SelectPdf.PdfLineCapStyle.RoundCap;
            case LocalLineCapStyle.ProjectingSquareCap:
                return SelectPdf.PdfLineCapStyle.ProjectingSquareCap;
        }
        return SelectPdf.PdfLineCapStyle.Default;
    }

    /// <summary>
    /// Converts a public dash style into a System.Drawing DashStyle. Default and Solid both produce
    /// DashStyle.Solid, so Default does not survive a round trip: it comes back from
    /// ToPdfLineDashStyle as Solid.
    /// </summary>
    public static System.Drawing.Drawing2D.DashStyle ToDashStyle(SelectPdf.PdfLineDashStyle input)
    {
        switch (input)
        {
            case SelectPdf.PdfLineDashStyle.Dash:
                return System.Drawing.Drawing2D.DashStyle.Dash;
            case SelectPdf.PdfLineDashStyle.DashDot:
                return System.Drawing.Drawing2D.DashStyle.DashDot;
            case SelectPdf.PdfLineDashStyle.DashDotDot:
                return System.Drawing.Drawing2D.DashStyle.DashDotDot;
            case SelectPdf.PdfLineDashStyle.Dot:
                return System.Drawing.Drawing2D.DashStyle.Dot;
            case SelectPdf.PdfLineDashStyle.Solid:
                return System.Drawing.Drawing2D.DashStyle.Solid;
            case SelectPdf.PdfLineDashStyle.Default:
                return System.Drawing.Drawing2D.DashStyle.Solid;
        }
        // Unknown public dash styles are also drawn as Solid.
        return System.Drawing.Drawing2D.DashStyle.Solid;
    }

    /// <summary>
    /// Converts a System.Drawing DashStyle back to the public enum. DashStyle.Custom is the one
    /// System.Drawing member with no case here, so it reaches the fallback and becomes Default, not
    /// Solid.
    /// </summary>
    public static SelectPdf.PdfLineDashStyle ToPdfLineDashStyle(System.Drawing.Drawing2D.DashStyle input)
    {
        switch (input)
        {
            case System.Drawing.Drawing2D.DashStyle.Dash:
                return SelectPdf.PdfLineDashStyle.Dash;
            case System.Drawing.Drawing2D.DashStyle.DashDot:
                return SelectPdf.PdfLineDashStyle.DashDot;
            case System.Drawing.Drawing2D.DashStyle.DashDotDot:
                return SelectPdf.PdfLineDashStyle.DashDotDot;
            case System.Drawing.Drawing2D.DashStyle.Dot:
                return SelectPdf.PdfLineDashStyle.Dot;
            case System.Drawing.Drawing2D.DashStyle.Solid:
                return SelectPdf.PdfLineDashStyle.Solid;
        }
        // The fallback is Default, unlike the Solid fallback of ToDashStyle. An unmatched
        // DashStyle therefore becomes Default here and then Solid on the way back.
        return SelectPdf.PdfLineDashStyle.Default;
    }

    /// <summary>
    /// Tests only for the 40-bit key. Every other input, including numbers that name no member,
    /// maps to ContentType.Key128Bit, so 128-bit is the default.
    /// </summary>
    public static ContentType ToLocalEncryptionKeySize(SelectPdf.PdfEncryptionKeySize input)
    {
        if (input == SelectPdf.PdfEncryptionKeySize.EncryptKey40Bit)
        {
            return ContentType.Key40Bit;
        }
        return ContentType.Key128Bit;
    }

    /// <summary>
    /// Inverse of ToLocalEncryptionKeySize. Only ContentType.Key40Bit selects the 40-bit key;
    /// everything else gives EncryptKey128Bit.
    /// </summary>
    public static SelectPdf.PdfEncryptionKeySize ToPdfEncryptionKeySize(ContentType input)
    {
        if (input == ContentType.Key40Bit)
        {
            return SelectPdf.PdfEncryptionKeySize.EncryptKey40Bit;
        }
        return SelectPdf.PdfEncryptionKeySize.EncryptKey128Bit;
    }

    /// <summary>
    /// Maps the four public certificate systems to ColorSource. CertificationAuthorities becomes
    /// CA, PersonalCertificates becomes MY, RootCertificationAuthorities becomes ROOT and
    /// SoftwarePublisherCertificates becomes SPC.
    /// </summary>
    public static ColorSource ToLocalCertificateSystem(SelectPdf.PdfCertificateSystem input)
    {
        switch (input)
        {
            case SelectPdf.PdfCertificateSystem.CertificationAuthorities:
                return ColorSource.CA;
            case SelectPdf.PdfCertificateSystem.PersonalCertificates:
                return ColorSource.MY;
            case SelectPdf.PdfCertificateSystem.RootCertificationAuthorities:
                return ColorSource.ROOT;
            case SelectPdf.PdfCertificateSystem.SoftwarePublisherCertificates:
                return ColorSource.SPC;
        }
        // An unknown value gives ColorSource.MY, the same result as PersonalCertificates.
        return ColorSource.MY;
    }

    /// <summary>
    /// Inverse of ToLocalCertificateSystem with the matching PersonalCertificates fallback, so the
    /// four named systems round-trip and unknown values agree in both directions.
    /// </summary>
    public static SelectPdf.PdfCertificateSystem ToPdfCertificateSystem(ColorSource input)
    {
        switch (input)
        {
            case ColorSource.CA:
                return SelectPdf.PdfCertificateSystem.CertificationAuthorities;
            case ColorSource.MY:
                return SelectPdf.PdfCertificateSystem.PersonalCertificates;
            case ColorSource.ROOT:
                return SelectPdf.PdfCertificateSystem.RootCertificationAuthorities;
            case ColorSource.SPC:
                return SelectPdf.PdfCertificateSystem.SoftwarePublisherCertificates;
        }
        return SelectPdf.PdfCertificateSystem.PersonalCertificates;
    }

    /// <summary>
    /// Maps each public fit mode to a DestinationKind whose name differs. For example,
    /// BoundingBoxWidth becomes FitBH and EntirePageHeight becomes FitV. None becomes XYZ.
    /// </summary>
    public static DestinationKind ToLocalDestinationFitMode(SelectPdf.PdfDestinationFitMode input)
    {
        switch (input)
        {
            case SelectPdf.PdfDestinationFitMode.EntirePage:
                return DestinationKind.Fit;
            case SelectPdf.PdfDestinationFitMode.BoundingBox:
                return DestinationKind.FitB;
            case SelectPdf.PdfDestinationFitMode.BoundingBoxWidth:
                return DestinationKind.FitBH;
            case SelectPdf.PdfDestinationFitMode.BoundingBoxHeight:
                return DestinationKind.FitBV;
            case SelectPdf.PdfDestinationFitMode.EntirePageWidth:
                return DestinationKind.FitH;
            case SelectPdf.PdfDestinationFitMode.EntirePageHeight:
                return DestinationKind.FitV;
            case SelectPdf.PdfDestinationFitMode.None:
                return DestinationKind.XYZ;
        }
        // The fallback is XYZ, the same as the None case.
        return DestinationKind.XYZ;
    }

    /// <summary>
    /// Inverse of ToLocalDestinationFitMode. Each of the seven DestinationKind members maps back to
    /// the fit mode it came from; for example, FitBV returns BoundingBoxHeight.
    /// </summary>
    public static SelectPdf.PdfDestinationFitMode ToPdfDestinationFitMode(DestinationKind input)
    {
        switch (input)
        {
            case DestinationKind.Fit:
                return SelectPdf.PdfDestinationFitMode.EntirePage;
            case DestinationKind.FitB:
                return SelectPdf.PdfDestinationFitMode.BoundingBox;
            case DestinationKind.FitBH:
                return SelectPdf.PdfDestinationFitMode.BoundingBoxWidth;
            case DestinationKind.FitBV:
                return SelectPdf.PdfDestinationFitMode.BoundingBoxHeight;
            case DestinationKind.FitH:
                return SelectPdf.PdfDestinationFitMode.EntirePageWidth;
            case DestinationKind.FitV:
                return SelectPdf.PdfDestinationFitMode.EntirePageHeight;
            case DestinationKind.XYZ:
                return SelectPdf.PdfDestinationFitMode.None;
        }
        // Unmatched DestinationKind values give None, mirroring the XYZ fallback of the inward
        // method.
        return SelectPdf.PdfDestinationFitMode.None;
    }

    /// <summary>
    /// Maps the seven public annotation icons one to one to LocalAnnotationIcon members of the same
    /// name.
    /// </summary>
    public static LocalAnnotationIcon ToLocalAnnotationIcon(SelectPdf.PdfAnnotationIcon input)
    {
        switch (input)
        {
            case SelectPdf.PdfAnnotationIcon.Comment:
                return LocalAnnotationIcon.Comment;
            case SelectPdf.PdfAnnotationIcon.Help:
                return LocalAnnotationIcon.Help;
            case SelectPdf.PdfAnnotationIcon.Insert:
                return LocalAnnotationIcon.Insert;
            case SelectPdf.PdfAnnotationIcon.Key:
                return LocalAnnotationIcon.Key;
            case SelectPdf.PdfAnnotationIcon.NewParagraph:
                return LocalAnnotationIcon.NewParagraph;
            case SelectPdf.PdfAnnotationIcon.Note:
                return LocalAnnotationIcon.Note;
            case SelectPdf.PdfAnnotationIcon.Paragraph:
                return LocalAnnotationIcon.Paragraph;
        }
        // Unknown icons fall back to Note.
        return LocalAnnotationIcon.Note;
    }

    /// <summary>
    /// Inverse of ToLocalAnnotationIcon. All seven icons round-trip unchanged, and the fallback is
    /// Note in both directions.
    /// </summary>
    public static SelectPdf.PdfAnnotationIcon ToPdfAnnotationIcon(LocalAnnotationIcon input)
    {
        switch (input)
        {
            case LocalAnnotationIcon.Comment:
                return SelectPdf.PdfAnnotationIcon.Comment;
            case LocalAnnotationIcon.Help:
                return SelectPdf.PdfAnnotationIcon.Help;
            case LocalAnnotationIcon.Insert:
                return SelectPdf.PdfAnnotationIcon.Insert;
            case LocalAnnotationIcon.Key:
                return SelectPdf.PdfAnnotationIcon.Key;
            case LocalAnnotationIcon.NewParagraph:
                return SelectPdf.PdfAnnotationIcon.NewParagraph;
            case LocalAnnotationIcon.Note:
                return SelectPdf.PdfAnnotationIcon.Note;
            case LocalAnnotationIcon.Paragraph:
                return SelectPdf.PdfAnnotationIcon.Paragraph;
        }
        return SelectPdf.PdfAnnotationIcon.Note;
    }

    /// <summary>
    /// Maps the four public full-screen exit modes to FullScreenExitMode members of the same name.
    /// </summary>
    public static FullScreenExitMode ToLocalFullScreenExitMode(SelectPdf.PdfViewerFullScreenExitMode input)
    {
        switch (input)
        {
            case SelectPdf.PdfViewerFullScreenExitMode.UseNone:
                return FullScreenExitMode.UseNone;
            case SelectPdf.PdfViewerFullScreenExitMode.UseOC:
                return FullScreenExitMode.UseOC;
            case SelectPdf.PdfViewerFullScreenExitMode.UseOutlines:
                return FullScreenExitMode.UseOutlines;
            case SelectPdf.PdfViewerFullScreenExitMode.UseThumbs:
                return FullScreenExitMode.UseThumbs;
        }
        // Unknown exit modes give UseNone.
        return FullScreenExitMode.UseNone;
    }

    /// <summary>
    /// Inverse of ToLocalFullScreenExitMode with the same UseNone fallback.
    /// </summary>
    public static SelectPdf.PdfViewerFullScreenExitMode ToPdfFullScreenExitMode(FullScreenExitMode input)
    {
        switch (input)
        {
            case FullScreenExitMode.UseNone:
                return SelectPdf.PdfViewerFullScreenExitMode.UseNone;
            case FullScreenExitMode.UseOC:
                return SelectPdf.PdfViewerFullScreenExitMode.UseOC;
            case FullScreenExitMode.UseOutlines:
                return SelectPdf.PdfViewerFullScreenExitMode.UseOutlines;
            case FullScreenExitMode.UseThumbs:
                return SelectPdf.PdfViewerFullScreenExitMode.UseThumbs;
        }
        return SelectPdf.PdfViewerFullScreenExitMode.UseNone;
    }

    /// <summary>
    /// Turns the public codes L2R and R2L into LeftToRight and RightToLeft. The two tests are
    /// independent, so their order does not matter.
    /// </summary>
    public static LocalViewerTextOrder ToLocalViewerTextOrder(SelectPdf.PdfViewerTextOrder input)
    {
        if (input == SelectPdf.PdfViewerTextOrder.L2R)
        {
            return LocalViewerTextOrder.LeftToRight;
        }
        if (input == SelectPdf.PdfViewerTextOrder.R2L)
        {
            return LocalViewerTextOrder.RightToLeft;
        }
        // Any other input reads as LeftToRight, the same as L2R.
        return LocalViewerTextOrder.LeftToRight;
    }

    /// <summary>
    /// Inverse of ToLocalViewerTextOrder. The two named orders round-trip unchanged, and an
    /// unmatched value gives L2R.
    /// </summary>
    public static SelectPdf.PdfViewerTextOrder ToPdfViewerTextOrder(LocalViewerTextOrder input)
    {
        if (input == LocalViewerTextOrder.LeftToRight)
        {
            return SelectPdf.PdfViewerTextOrder.L2R;
        }
        if (input == LocalViewerTextOrder.RightToLeft)
        {
            return SelectPdf.PdfViewerTextOrder.R2L;
        }
        return SelectPdf.PdfViewerTextOrder.L2R;
    }

    /// <summary>
    /// Maps the four public page layouts to LocalViewerPageLayout members of the same name.
    /// </summary>
    public static LocalViewerPageLayout ToLocalViewerPageLayout(SelectPdf.PdfViewerPageLayout input)
    {
        switch (input)
        {
            case SelectPdf.PdfViewerPageLayout.OneColumn:
                return LocalViewerPageLayout.OneColumn;
            case SelectPdf.PdfViewerPageLayout.SinglePage:
                return LocalViewerPageLayout.SinglePage;
            case SelectPdf.PdfViewerPageLayout.TwoColumnLeft:
                return LocalViewerPageLayout.TwoColumnLeft;
            case SelectPdf.PdfViewerPageLayout.TwoColumnRight:
                return LocalViewerPageLayout.TwoColumnRight;
        }
        // Unknown layouts fall back to SinglePage.
        return LocalViewerPageLayout.SinglePage;
    }

    /// <summary>
    /// Inverse of ToLocalViewerPageLayout with the same SinglePage fallback.
    /// </summary>
    public static SelectPdf.PdfViewerPageLayout ToPdfViewerPageLayout(LocalViewerPageLayout input)
    {
        switch (input)
        {
            case LocalViewerPageLayout.OneColumn:
                return SelectPdf.PdfViewerPageLayout.OneColumn;
            case LocalViewerPageLayout.SinglePage:
                return SelectPdf.PdfViewerPageLayout.SinglePage;
            case LocalViewerPageLayout.TwoColumnLeft:
                return SelectPdf.PdfViewerPageLayout.TwoColumnLeft;
            case LocalViewerPageLayout.TwoColumnRight:
                return SelectPdf.PdfViewerPageLayout.TwoColumnRight;
        }
        return SelectPdf.PdfViewerPageLayout.SinglePage;
    }

    /// <summary>
    /// Maps the six public page modes one to one to LocalViewerPageMode. FullScreen and
    /// UseAttachments are carried across like the others.
    /// </summary>
    public static LocalViewerPageMode ToLocalViewerPageMode(SelectPdf.PdfViewerPageMode input)
    {
        switch (input)
        {
            case SelectPdf.PdfViewerPageMode.FullScreen:
                return LocalViewerPageMode.FullScreen;
            case SelectPdf.PdfViewerPageMode.UseNone:
                return LocalViewerPageMode.UseNone;
            case SelectPdf.PdfViewerPageMode.UseOC:
                return LocalViewerPageMode.UseOC;
            case SelectPdf.PdfViewerPageMode.UseOutlines:
                return LocalViewerPageMode.UseOutlines;
            case SelectPdf.PdfViewerPageMode.UseAttachments:
                return LocalViewerPageMode.UseAttachments;
            case SelectPdf.PdfViewerPageMode.UseThumbs:
                return LocalViewerPageMode.UseThumbs;
        }
        // Unknown page modes give UseNone.
        return LocalViewerPageMode.UseNone;
    }

    /// <summary>
    /// Inverse of ToLocalViewerPageMode. All six modes round-trip unchanged, with UseNone as the
    /// fallback in both directions.
    /// </summary>
    public static SelectPdf.PdfViewerPageMode ToPdfViewerPageMode(LocalViewerPageMode input)
    {
        switch (input)
        {
            case LocalViewerPageMode.FullScreen:
                return SelectPdf.PdfViewerPageMode.FullScreen;
            case LocalViewerPageMode.UseNone:
                return SelectPdf.PdfViewerPageMode.UseNone;
            case LocalViewerPageMode.UseOC:
                return SelectPdf.PdfViewerPageMode.UseOC;
            case LocalViewerPageMode.UseOutlines:
                return SelectPdf.PdfViewerPageMode.UseOutlines;
            case LocalViewerPageMode.UseAttachments:
                return SelectPdf.PdfViewerPageMode.UseAttachments;
            case LocalViewerPageMode.UseThumbs:
                return SelectPdf.PdfViewerPageMode.UseThumbs;
        }
        return SelectPdf.PdfViewerPageMode.UseNone;
    }

    /// <summary>
    /// Maps the three public compression levels to CompressionLevel members of the same name.
    /// </summary>
    public static CompressionLevel ToLocalCompressionLevel(SelectPdf.PdfCompressionLevel input)
    {
        switch (input)
        {
            case SelectPdf.PdfCompressionLevel.Best:
                return CompressionLevel.Best;
            case SelectPdf.PdfCompressionLevel.NoCompression:
                return CompressionLevel.NoCompression;
            case SelectPdf.PdfCompressionLevel.Normal:
                return CompressionLevel.Normal;
        }
        // Unrecognised levels fall back to Normal, not to NoCompression.
        return CompressionLevel.Normal;
    }

    /// <summary>
    /// Inverse of ToLocalCompressionLevel, written as an if chain but with the same effect as a
    /// switch, because the three tests cannot match the same value.
    /// </summary>
    public static SelectPdf.PdfCompressionLevel ToPdfCompressionLevel(CompressionLevel input)
    {
        if (input == CompressionLevel.NoCompression)
        {
            return SelectPdf.PdfCompressionLevel.NoCompression;
        }
        if (input == CompressionLevel.Normal)
        {
            return SelectPdf.PdfCompressionLevel.Normal;
        }
        if (input == CompressionLevel.Best)
        {
            return SelectPdf.PdfCompressionLevel.Best;
        }
        // Anything other than the three levels gives the public Normal.
        return SelectPdf.PdfCompressionLevel.Normal;
    }

    /// <summary>
    /// Gives each structure tag kind its own fixed integer and returns the string that
    /// StringResolver.Decode produces for it. The names themselves are not held in this method. Two
    /// tag kinds share a name only when they pass the same integer.
    /// </summary>
    public static string ToTagName(SelectPdf.PdfTagType input)
    {
        switch (input)
        {
            case SelectPdf.PdfTagType.Document:
                return StringResolver.Decode(-75758848);
            case SelectPdf.PdfTagType.Part:
                return StringResolver.Decode(-75758829);
            case SelectPdf.PdfTagType.Section:
                return StringResolver.Decode(-75758802);
            case SelectPdf.PdfTagType.Division:
                return StringResolver.Decode(-75758811);
            case SelectPdf.PdfTagType.Paragraph:
                return StringResolver.Decode(-75685735);
            case SelectPdf.PdfTagType.Heading:
                return StringResolver.Decode(-75685031);
            case SelectPdf.PdfTagType.Heading1:
                return StringResolver.Decode(-75758797);
            case SelectPdf.PdfTagType.Heading2:
                return StringResolver.Decode(-75759416);
            case SelectPdf.PdfTagType.Heading3:
                return StringResolver.Decode(-75759423);
            case SelectPdf.PdfTagType.Heading4:
                return StringResolver.Decode(-75759394);
            case SelectPdf.PdfTagType.Heading5:
                return StringResolver.Decode(-75759401);
            case SelectPdf.PdfTagType.Heading6:
                return StringResolver.Decode(-75759380);
            case SelectPdf.PdfTagType.Span:
                return StringResolver.Decode(-75759387);
            case SelectPdf.PdfTagType.Figure:
                return StringResolver.Decode(-75759376);
            case SelectPdf.PdfTagType.List:
                return StringResolver.Decode(-75685083);
            case SelectPdf.PdfTagType.ListItem:
                return StringResolver.Decode(-75759475);
            case SelectPdf.PdfTagType.ListBody:
                return StringResolver.Decode(-75759462);
            case SelectPdf.PdfTagType.Label:
                return StringResolver.Decode(-75759466);
            case SelectPdf.PdfTagType.Table:
                return StringResolver.Decode(-75759444);
            case SelectPdf.PdfTagType.TableRow:
                return StringResolver.Decode(-75759432);
            case SelectPdf.PdfTagType.TableHeader:
                return StringResolver.Decode(-75759439);
            case SelectPdf.PdfTagType.TableDataCell:
                return StringResolver.Decode(-75759538);
            case SelectPdf.PdfTagType.Caption:
                return StringResolver.Decode(-75759545);
            case SelectPdf.PdfTagType.Link:
                return StringResolver.Decode(-75759535);
            case SelectPdf.PdfTagType.Quote:
                return StringResolver.Decode(-75637069);
            case SelectPdf.PdfTagType.Note:
                return StringResolver.Decode(-75759508);
            case SelectPdf.PdfTagType.Reference:
                return StringResolver.Decode(-75759493);
            case SelectPdf.PdfTagType.Code:
                return StringResolver.Decode(-75759605);
            case SelectPdf.PdfTagType.TableOfContents:
                return StringResolver.Decode(-75759610);
            case SelectPdf.PdfTagType.TableOfContentsItem:
                return StringResolver.Decode(-75759588);
            case SelectPdf.PdfTagType.Form:
                return StringResolver.Decode(-75759573);
        }
        // The fallback passes the same integer as the Paragraph case, so an unknown tag kind gets
        // Paragraph's name. Changing either call without the other would separate the two.
        return StringResolver.Decode(-75685735);
    }

    /// <summary>
    /// Converts inward only. The four named public relationships map to AttachmentRelationship
    /// members of the same name.
    /// </summary>
    public static AttachmentRelationship ToLocalAttachmentRelationship(SelectPdf.PdfAttachmentRelationship input)
    {
        switch (input)
        {
            case SelectPdf.PdfAttachmentRelationship.Source:
                return AttachmentRelationship.Source;
            case SelectPdf.PdfAttachmentRelationship.Data:
                return AttachmentRelationship.Data;
            case SelectPdf.PdfAttachmentRelationship.Alternative:
                return AttachmentRelationship.Alternative;
            case SelectPdf.PdfAttachmentRelationship.Supplement:
                return AttachmentRelationship.Supplement;
        }
        // Unspecified comes only from this fallback, because none of the cases return it.
        return AttachmentRelationship.Unspecified;
    }

    /// <summary>
    /// Picks a specific PdfConformance2 member for each public standard. For example, PdfA becomes
    /// Pdf_A_1b, PdfX becomes Pdf_X_1a, and PdfA3U becomes Pdf_A_3u.
    /// </summary>
    public static PdfConformance2 ToLocalStandard(SelectPdf.PdfStandard input)
    {
        switch (input)
        {
            case SelectPdf.PdfStandard.Full:
                return PdfConformance2.Pdf_Full;
            case SelectPdf.PdfStandard.PdfA:
                return PdfConformance2.Pdf_A_1b;
            case SelectPdf.PdfStandard.PdfX:
                return PdfConformance2.Pdf_X_1a;
            case SelectPdf.PdfStandard.PdfSiqQLevelA:
                return PdfConformance2.Pdf_SiqQ_a;
            case SelectPdf.PdfStandard.PdfSiqQLevelB:
                return PdfConformance2.PdfSiqQ_b;
            case SelectPdf.PdfStandard.PdfA2B:
                return PdfConformance2.Pdf_A_2b;
            case SelectPdf.PdfStandard.PdfA3B:
                return PdfConformance2.Pdf_A_3b;
            case SelectPdf.PdfStandard.PdfA3U:
                return PdfConformance2.Pdf_A_3u;
            case SelectPdf.PdfStandard.PdfA3A:
                return PdfConformance2.Pdf_A_3a;
        }
        // Unknown standards give Pdf_Full, the same result as the Full case.
        return PdfConformance2.Pdf_Full;
    }

    /// <summary>
    /// Derives a PdfConformance value from the same public standard that ToLocalStandard reads.
    /// Full, PdfSiqQLevelA and PdfSiqQLevelB all give None, so this result alone cannot tell those
    /// three apart. For example, PdfX becomes Pdf_X1A2001.
    /// </summary>
    public static PdfConformance ToPdfaConformance(SelectPdf.PdfStandard input)
    {
        switch (input)
        {
            case SelectPdf.PdfStandard.Full:
                return PdfConformance.None;
            case SelectPdf.PdfStandard.PdfA:
                return PdfConformance.Pdf_A1B;
            case SelectPdf.PdfStandard.PdfX:
                return PdfConformance.Pdf_X1A2001;
            case SelectPdf.PdfStandard.PdfSiqQLevelA:
                return PdfConformance.None;
            case SelectPdf.PdfStandard.PdfSiqQLevelB:
                return PdfConformance.None;
            case SelectPdf.PdfStandard.PdfA2B:
                return PdfConformance.Pdf_A2B;
            case SelectPdf.PdfStandard.PdfA3B:
                return PdfConformance.Pdf_A3B;
            case SelectPdf.PdfStandard.PdfA3U:
                return PdfConformance.Pdf_A3U;
            case SelectPdf.PdfStandard.PdfA3A:
                return PdfConformance.Pdf_A3A;
        }
        // Standards outside the listed cases also give None.
        return PdfConformance.None;
    }

    /// <summary>
    /// Converts the nine listed PdfConformance2 members back to their public standards. For example,
    /// Pdf_A_2b becomes PdfA2B.
    /// </summary>
    public static SelectPdf.PdfStandard ToPdfStandard(PdfConformance2 input)
    {
        switch (input)
        {
            case PdfConformance2.Pdf_Full:
                return SelectPdf.PdfStandard.Full;
            case PdfConformance2.Pdf_A_1b:
                return SelectPdf.PdfStandard.PdfA;
            case PdfConformance2.Pdf_X_1a:
                return SelectPdf.PdfStandard.PdfX;
            case PdfConformance2.Pdf_SiqQ_a:
                return SelectPdf.PdfStandard.PdfSiqQLevelA;
            case PdfConformance2.PdfSiqQ_b:
                return SelectPdf.PdfStandard.PdfSiqQLevelB;
            case PdfConformance2.Pdf_A_2b:
                return SelectPdf.PdfStandard.PdfA2B;
            case PdfConformance2.Pdf_A_3b:
                return SelectPdf.PdfStandard.PdfA3B;
            case PdfConformance2.Pdf_A_3u:
                return SelectPdf.PdfStandard.PdfA3U;
            case PdfConformance2.Pdf_A_3a:
                return SelectPdf.PdfStandard.PdfA3A;
        }
        // Every PdfConformance2 value not named in the cases returns Full.
        return SelectPdf.PdfStandard.Full;
    }
}
