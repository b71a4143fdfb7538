/*
 * Converts PDF settings between the public enums callers use (PdfColorSpace, PdfStandard, the
 * PdfText and PdfViewer enums, PdfAttachmentRelationship) and the internal kinds. Each conversion
 * is a stateless static method, and most come in pairs whose listed members map one to one in both
 * directions. A value that no case names does not throw; it falls back to a fixed default such as
 * RGB, Full, None or Default, Top, UseNone, LeftToRight or SinglePage. The PDF/A-3 standards are
 * the one exception, because they convert only from the internal side.
 */
using System;
using SelectPdf;

internal sealed class PdfEnumMapper
{
	/// <summary>
	/// Only CMYK and GrayScale are matched, so RGB and any unlisted value both come out as RGB.
	/// </summary>
	public static ColorSpaceKind ToColorSpaceKind(PdfColorSpace colorSpace)
	{
		PdfColorSpace pdfColorSpace = colorSpace;
		if (pdfColorSpace != PdfColorSpace.CMYK)
		{
			if (pdfColorSpace == PdfColorSpace.GrayScale)
			{
				return ColorSpaceKind.GrayScale;
			}
		}
		else
		{
			return ColorSpaceKind.CMYK;
		}
		return ColorSpaceKind.RGB;
	}

	/// <summary>
	/// Mirrors ToColorSpaceKind with the same RGB fallback, so CMYK, GrayScale and RGB all survive
	/// a round trip.
	/// </summary>
	public static PdfColorSpace ToPdfColorSpace(ColorSpaceKind colorSpaceKind)
	{
		ColorSpaceKind kind = colorSpaceKind;
		if (kind != ColorSpaceKind.CMYK)
		{
			if (kind == ColorSpaceKind.GrayScale)
			{
				return PdfColorSpace.GrayScale;
			}
		}
		else
		{
			return PdfColorSpace.CMYK;
		}
		return PdfColorSpace.RGB;
	}

	/// <summary>
	/// No reverse method exists here, and any relationship other than the four named ones becomes
	/// Unspecified.
	/// </summary>
	public static AttachmentRelation ToAttachmentRelation(PdfAttachmentRelationship relationship)
	{
		PdfAttachmentRelationship pdfAttachmentRelationship = relationship;
		switch (pdfAttachmentRelationship)
		{
		case PdfAttachmentRelationship.Source:
			return AttachmentRelation.Source;
		case PdfAttachmentRelationship.Data:
			return AttachmentRelation.Data;
		case PdfAttachmentRelationship.Alternative:
			return AttachmentRelation.Alternative;
		case PdfAttachmentRelationship.Supplement:
			return AttachmentRelation.Supplement;
		default:
			return AttachmentRelation.Unspecified;
		}
	}

	/// <summary>
	/// Maps each public standard to one internal conformance level: PdfA means A-1b and PdfX means
	/// X-1a.
	/// </summary>
	public static PdfConformance ToPdfStandardKind(PdfStandard standard)
	{
		PdfStandard pdfStandard = standard;
		switch (pdfStandard)
		{
		case PdfStandard.Full:
			return PdfConformance.Pdf_Full;
		case PdfStandard.PdfA:
			return PdfConformance.Pdf_A_1b;
		case PdfStandard.PdfX:
			return PdfConformance.Pdf_X_1a;
		case PdfStandard.PdfSiqQLevelA:
			return PdfConformance.Pdf_SiqQ_a;
		case PdfStandard.PdfSiqQLevelB:
			return PdfConformance.PdfSiqQ_b;
		case PdfStandard.PdfA2B:
			return PdfConformance.Pdf_A_2b;
		// The three PDF/A-3 standards raise an exception here, although ToPdfStandard produces
		// them from Pdf_A_3b, Pdf_A_3u and Pdf_A_3a, so those values do not survive a round trip
		// through this pair.
		case PdfStandard.PdfA3B:
		case PdfStandard.PdfA3U:
		case PdfStandard.PdfA3A:
			throw new Exception(ResourceStrings.msu(-1997751932));
		// Unlisted values are treated as full PDF, the same default that ToPdfStandard uses.
		default:
			return PdfConformance.Pdf_Full;
		}
	}

	/// <summary>
	/// Inverts ToPdfStandardKind and also covers the three A-3 levels. For example, Pdf_A_2b gives
	/// PdfA2B and an unknown level gives Full.
	/// </summary>
	public static PdfStandard ToPdfStandard(PdfConformance conformance)
	{
		switch (conformance)
		{
		case PdfConformance.Pdf_Full:
			return PdfStandard.Full;
		case PdfConformance.Pdf_A_1b:
			return PdfStandard.PdfA;
		case PdfConformance.Pdf_X_1a:
			return PdfStandard.PdfX;
		case PdfConformance.Pdf_SiqQ_a:
			return PdfStandard.PdfSiqQLevelA;
		case PdfConformance.PdfSiqQ_b:
			return PdfStandard.PdfSiqQLevelB;
		case PdfConformance.Pdf_A_2b:
			return PdfStandard.PdfA2B;
		case PdfConformance.Pdf_A_3b:
			return PdfStandard.PdfA3B;
		case PdfConformance.Pdf_A_3u:
			return PdfStandard.PdfA3U;
		case PdfConformance.Pdf_A_3a:
			return PdfStandard.PdfA3A;
		default:
			return PdfStandard.Full;
		}
	}

	/// <summary>
	/// Default and None stand for the same unset alignment on the two sides, and any unlisted value
	/// is also treated as unset.
	/// </summary>
	public static TextAlignment ToTextHAlign(PdfTextHorizontalAlign align)
	{
		PdfTextHorizontalAlign pdfTextHorizontalAlign = align;
		switch (pdfTextHorizontalAlign)
		{
		case PdfTextHorizontalAlign.Default:
			return TextAlignment.None;
		case PdfTextHorizontalAlign.Left:
			return TextAlignment.Left;
		case PdfTextHorizontalAlign.Right:
			return TextAlignment.Right;
		case PdfTextHorizontalAlign.Center:
			return TextAlignment.Center;
		case PdfTextHorizontalAlign.Justify:
			return TextAlignment.Justify;
		default:
			return TextAlignment.None;
		}
	}

	public static PdfTextHorizontalAlign ToPdfTextHorizontalAlign(TextAlignment alignment)
	{
		switch (alignment)
		{
		case TextAlignment.None:
			return PdfTextHorizontalAlign.Default;
		case TextAlignment.Left:
			return PdfTextHorizontalAlign.Left;
		case TextAlignment.Right:
			return PdfTextHorizontalAlign.Right;
		case TextAlignment.Center:
			return PdfTextHorizontalAlign.Center;
		case TextAlignment.Justify:
			return PdfTextHorizontalAlign.Justify;
		default:
			return PdfTextHorizontalAlign.Default;
		}
	}

	/// <summary>
	/// Top and any unlisted value both become Top.
	/// </summary>
	public static TextVAlign ToTextVAlign(PdfTextVerticalAlign align)
	{
		PdfTextVerticalAlign pdfTextVerticalAlign = align;
		switch (pdfTextVerticalAlign)
		{
		case PdfTextVerticalAlign.Top:
			return TextVAlign.Top;
		case PdfTextVerticalAlign.Middle:
			return TextVAlign.Middle;
		case PdfTextVerticalAlign.Bottom:
			return TextVAlign.Bottom;
		default:
			return TextVAlign.Top;
		}
	}

	/// <summary>
	/// Checks only Middle and Bottom, so Top and any other value return Top, which matches
	/// ToTextVAlign.
	/// </summary>
	public static PdfTextVerticalAlign ToPdfTextVerticalAlign(TextVAlign alignment)
	{
		TextVAlign vAlign = alignment;
		if (vAlign != TextVAlign.Middle)
		{
			if (vAlign == TextVAlign.Bottom)
			{
				return PdfTextVerticalAlign.Bottom;
			}
		}
		else
		{
			return PdfTextVerticalAlign.Middle;
		}
		return PdfTextVerticalAlign.Top;
	}

	/// <summary>
	/// The four exit modes map by name, and anything else becomes UseNone in both directions.
	/// </summary>
	public static FullScreenExitKind ToFullScreenExitKind(PdfViewerFullScreenExitMode mode)
	{
		PdfViewerFullScreenExitMode pdfViewerFullScreenExitMode = mode;
		switch (pdfViewerFullScreenExitMode)
		{
		case PdfViewerFullScreenExitMode.UseNone:
			return FullScreenExitKind.UseNone;
		case PdfViewerFullScreenExitMode.UseOC:
			return FullScreenExitKind.UseOC;
		case PdfViewerFullScreenExitMode.UseOutlines:
			return FullScreenExitKind.UseOutlines;
		case PdfViewerFullScreenExitMode.UseThumbs:
			return FullScreenExitKind.UseThumbs;
		default:
			return FullScreenExitKind.UseNone;
		}
	}

	public static PdfViewerFullScreenExitMode ToPdfFullScreenExitMode(FullScreenExitKind kind)
	{
		switch (kind)
		{
		case FullScreenExitKind.UseNone:
			return PdfViewerFullScreenExitMode.UseNone;
		case FullScreenExitKind.UseOC:
			return PdfViewerFullScreenExitMode.UseOC;
		case FullScreenExitKind.UseOutlines:
			return PdfViewerFullScreenExitMode.UseOutlines;
		case FullScreenExitKind.UseThumbs:
			return PdfViewerFullScreenExitMode.UseThumbs;
		default:
			return PdfViewerFullScreenExitMode.UseNone;
		}
	}

	/// <summary>
	/// R2L is the only order that yields RightToLeft, so L2R and unknown values both give
	/// LeftToRight.
	/// </summary>
	public static TextDirection ToTextDirection(PdfViewerTextOrder textOrder)
	{
		if (textOrder == PdfViewerTextOrder.L2R)
		{
			return TextDirection.LeftToRight;
		}
		if (textOrder == PdfViewerTextOrder.R2L)
		{
			return TextDirection.RightToLeft;
		}
		return TextDirection.LeftToRight;
	}

	/// <summary>
	/// Only RightToLeft maps to R2L, so any other direction is written as L2R.
	/// </summary>
	public static PdfViewerTextOrder ToPdfViewerTextOrder(TextDirection direction)
	{
		if (direction == TextDirection.RightToLeft)
		{
			return PdfViewerTextOrder.R2L;
		}
		return PdfViewerTextOrder.L2R;
	}

	/// <summary>
	/// Unlisted layouts become SinglePage, both here and in ToPdfViewerPageLayout.
	/// </summary>
	public static PageLayoutKind ToPageLayoutKind(PdfViewerPageLayout layout)
	{
		PdfViewerPageLayout pdfViewerPageLayout = layout;
		switch (pdfViewerPageLayout)
		{
		case PdfViewerPageLayout.SinglePage:
			return PageLayoutKind.SinglePage;
		case PdfViewerPageLayout.OneColumn:
			return PageLayoutKind.OneColumn;
		case PdfViewerPageLayout.TwoColumnLeft:
			return PageLayoutKind.TwoColumnLeft;
		case PdfViewerPageLayout.TwoColumnRight:
			return PageLayoutKind.TwoColumnRight;
		default:
			return PageLayoutKind.SinglePage;
		}
	}

	public static PdfViewerPageLayout ToPdfViewerPageLayout(PageLayoutKind kind)
	{
		switch (kind)
		{
		case PageLayoutKind.OneColumn:
			return PdfViewerPageLayout.OneColumn;
		case PageLayoutKind.SinglePage:
			return PdfViewerPageLayout.SinglePage;
		case PageLayoutKind.TwoColumnLeft:
			return PdfViewerPageLayout.TwoColumnLeft;
		case PageLayoutKind.TwoColumnRight:
			return PdfViewerPageLayout.TwoColumnRight;
		default:
			return PdfViewerPageLayout.SinglePage;
		}
	}

	/// <summary>
	/// The six modes map by name in both directions, and an unlisted value becomes UseNone here and
	/// in ToPdfViewerPageMode.
	/// </summary>
	public static PageModeKind ToPageModeKind(PdfViewerPageMode mode)
	{
		PdfViewerPageMode pdfViewerPageMode = mode;
		switch (pdfViewerPageMode)
		{
		case PdfViewerPageMode.UseNone:
			return PageModeKind.UseNone;
		case PdfViewerPageMode.UseOC:
			return PageModeKind.UseOC;
		case PdfViewerPageMode.UseOutlines:
			return PageModeKind.UseOutlines;
		case PdfViewerPageMode.UseThumbs:
			return PageModeKind.UseThumbs;
		case PdfViewerPageMode.FullScreen:
			return PageModeKind.FullScreen;
		case PdfViewerPageMode.UseAttachments:
			return PageModeKind.UseAttachments;
		default:
			return PageModeKind.UseNone;
		}
	}

	public static PdfViewerPageMode ToPdfViewerPageMode(PageModeKind kind)
	{
		switch (kind)
		{
		case PageModeKind.FullScreen:
			return PdfViewerPageMode.FullScreen;
		case PageModeKind.UseNone:
			return PdfViewerPageMode.UseNone;
		case PageModeKind.UseOC:
			return PdfViewerPageMode.UseOC;
		case PageModeKind.UseOutlines:
			return PdfViewerPageMode.UseOutlines;
		case PageModeKind.UseAttachments:
			return PdfViewerPageMode.UseAttachments;
		case PageModeKind.UseThumbs:
			return PdfViewerPageMode.UseThumbs;
		default:
			return PdfViewerPageMode.UseNone;
		}
	}
}
