/*
 * Holds several unrelated internal helpers that share no state. A string value turns each
 * character into one byte when it is written as tagged binary data, and it can be rebuilt from
 * bytes the same way. An abstract reader records a font file and an offset for subclasses that
 * read from it. A sequence type parses an optional tagged version, three required elements and an
 * optional tagged table, then writes them back in the same order. A converter class maps public
 * document options to internal enums and back, with a fixed fallback for any value it does not
 * list.
 */
using System;
using SelectPdf;

internal sealed partial class EncodedStringValue : NamedItem2
{
	private string text;

	public EncodedStringValue(string a)
	{
		if (a == null)
		{
			throw new ArgumentNullException("string cannot be null");
		}
		text = a;
	}

	public override string GetDescription()
	{
		return text;
	}

	/// <summary>
	/// Writes the payload from ToBytes under tag 20, so text with a character above 255 makes this
	/// call throw just as ToBytes does.
	/// </summary>
	internal override void WriteTo(TlvWriter writer)
	{
		writer.WriteBytes(20, ToBytes());
	}

	public byte[] ToBytes()
	{
		return StringToBytes(text);
	}

	/// <summary>
	/// Uses ordinal, case-sensitive string equality. A value of any other type, or null, is unequal
	/// rather than an error.
	/// </summary>
	protected override bool IsEqualTo(EncodedValue a)
	{
		EncodedStringValue other = a as EncodedStringValue;
		if (other == null)
		{
			return false;
		}
		return text.Equals(other.text);
	}

	/// <summary>
	/// Maps each character to one byte with the same numeric value, so "Az" becomes {65, 122}.
	/// Convert.ToByte throws OverflowException for a character above 255, so text outside that
	/// range cannot be encoded. Empty text yields an empty array.
	/// </summary>
	private byte[] StringToBytes(string a)
	{
		byte[] array = new byte[a.Length];
		for (int i = 0; i < array.Length; i++)
		{
			array[i] = Convert.ToByte(a[i]);
		}
		return array;
	}

	/// <summary>
	/// Returns null as null and returns an existing instance unchanged. Every other type is
	/// rejected with ArgumentException.
	/// </summary>
	internal static EncodedStringValue FromObject(object a)
	{
		if (a == null || a is EncodedStringValue)
		{
			return (EncodedStringValue)a;
		}
		throw new ArgumentException("illegal object in GetInstance: ");
	}

	/// <summary>
	/// When c is true, the inner value must already be this type or null, otherwise FromObject
	/// throws. When c is false, an inner value of another type is read as an octet string and its
	/// octets become a new value.
	/// </summary>
	internal static EncodedStringValue FromSource(ResourceKey a, bool c)
	{
		EncodedValue value = a.GetSourceKey();
		if (c || value is EncodedStringValue)
		{
			return FromObject(value);
		}
		return new EncodedStringValue(OctetStringValue.GetInstance(value).GetOctets());
	}

	/// <summary>
	/// Inverse of StringToBytes: each byte becomes the character with the same code, so any byte
	/// from 0 to 255 round-trips exactly through ToBytes.
	/// </summary>
	internal static string BytesToString(byte[] a)
	{
		char[] array = new char[a.Length];
		for (int i = 0; i < array.Length; i++)
		{
			array[i] = Convert.ToChar(a[i]);
		}
		return new string(array);
	}
}

/// <summary>
/// Base for readers bound to one font file and one starting offset, both fixed at construction.
/// Subclasses do their work in Apply with a reader supplied by the caller.
/// </summary>
internal abstract class SourceReader
{
	private readonly FontFile2 fontFile;

	private readonly long position;

	public SourceReader(FontFile2 a, long c)
	{
		fontFile = a;
		position = c;
	}

	/// <summary>
	/// Asks the font file for a reader on every call; whether that reader is shared or new depends
	/// on FontFile2.
	/// </summary>
	protected BinaryDataReader2 Fetch()
	{
		return fontFile.GetReader();
	}

	/// <summary>
	/// Returns the font file itself, not a reader; Fetch is the method that gives a reader.
	/// </summary>
	internal FontFile2 GetReader()
	{
		return fontFile;
	}

	public long GetPosition()
	{
		return position;
	}

	public abstract void Apply(BinaryDataReader2 p0);
}

/// <summary>
/// Keeps the parsed fields in the order version, wrapper, time, items, expressions, and GetMetadata
/// writes them back in that same order.
/// </summary>
internal sealed class TaggedSequence : DerEncodableBase
{
	/// <summary>
	/// Records whether the version appeared in the input, so it is written back even when it equals
	/// DefaultVersion.
	/// </summary>
	private bool hasVersion;

	private BinaryValue version;

	private WrapperHolder wrapper;

	private GeneralizedTime time;

	private EncodableSequence items;

	private ExpressionTable expressions;

	private static readonly BinaryValue DefaultVersion = new BinaryValue(0);

	/// <summary>
	/// Reads elements by a running index num. A five-element input that starts with a kind-0 key
	/// takes the version from a[0] and wrapper, time and items from a[1] to a[3]. Because the count
	/// 5 exceeds num 4, expressions comes from a[4]. A three-element input without that key fills
	/// wrapper, time and items from a[0] to a[2] and leaves expressions null. A wrong element type
	/// makes a cast throw InvalidCastException.
	/// </summary>
	private TaggedSequence(EncodableSequence a)
	{
		int num = 0;
		DerEncodableBase first = a[0];
		if (first is ResourceKey)
		{
			ResourceKey key = (ResourceKey)(object)first;
			if (key.GetKind() == 0)
			{
				hasVersion = true;
				version = BinaryValue.FromEncoded(key, true);
				num++;
			}
			else
			{
				// A key of any other kind is not consumed, so num stays 0 and that same element is
				// handed to the wrapper next.
				version = DefaultVersion;
			}
		}
		else
		{
			version = DefaultVersion;
		}
		wrapper = new WrapperHolder().Wrap(a[num++]);
		time = (GeneralizedTime)(object)a[num++];
		items = (EncodableSequence)(object)a[num++];
		// Only one element past items is read; any further elements are ignored.
		if (a.GetCount() > num)
		{
			expressions = ExpressionTable.Create((ResourceKey)(object)a[num], true);
		}
	}

	/// <summary>
	/// Returns null and existing instances unchanged, parses a raw sequence, and rejects anything
	/// else with ArgumentException.
	/// </summary>
	internal TaggedSequence Wrap(object a)
	{
		if (a == null || a is TaggedSequence)
		{
			return (TaggedSequence)a;
		}
		if (a is EncodableSequence)
		{
			return new TaggedSequence((EncodableSequence)a);
		}
		throw new ArgumentException("illegal object in GetInstance: ");
	}

	internal EncodableSequence GetItems()
	{
		return items;
	}

	public override EncodedValue GetMetadata()
	{
		ElementList4 list = new ElementList4();
		// Writes the version under tag 0 when it was present in the input or differs from the
		// default. An input without a version therefore round-trips without one.
		if (hasVersion || !version.Equals(DefaultVersion))
		{
			list.AddRange(new TaggedEncoder(true, 0, version));
		}
		list.AddRange(wrapper, time, items);
		// Expressions go last under tag 1 and are left out when absent.
		if (expressions != null)
		{
			list.AddRange(new TaggedEncoder(true, 1, expressions));
		}
		return new ElementCollection2(list);
	}
}

/// <summary>
/// Each public-to-internal method has a reverse twin, and every listed member round-trips through
/// the pair. Any unlisted value falls to a fixed default, such as RGB for colour space or Full for
/// conformance.
/// </summary>
internal sealed class PdfEnumConverter2
{
	public static ColorMode2 ToColorSpace(PdfColorSpace a)
	{
		switch (a)
		{
		case PdfColorSpace.RGB:
			return ColorMode2.RGB;
		case PdfColorSpace.CMYK:
			return ColorMode2.CMYK;
		case PdfColorSpace.GrayScale:
			return ColorMode2.GrayScale;
		default:
			return ColorMode2.RGB;
		}
	}

	public static PdfColorSpace ToPdfColorSpace(ColorMode2 a)
	{
		switch (a)
		{
		case ColorMode2.RGB:
			return PdfColorSpace.RGB;
		case ColorMode2.CMYK:
			return PdfColorSpace.CMYK;
		case ColorMode2.GrayScale:
			return PdfColorSpace.GrayScale;
		default:
			return PdfColorSpace.RGB;
		}
	}

	/// <summary>
	/// Has no reverse method here. Any relationship other than the four listed becomes Unspecified.
	/// </summary>
	public static AttachmentRelationship ToAttachmentRelationship(PdfAttachmentRelationship a)
	{
		switch (a)
		{
		case PdfAttachmentRelationship.Source:
			return AttachmentRelationship.Source;
		case PdfAttachmentRelationship.Data:
			return AttachmentRelationship.Data;
		case PdfAttachmentRelationship.Alternative:
			return AttachmentRelationship.Alternative;
		case PdfAttachmentRelationship.Supplement:
			return AttachmentRelationship.Supplement;
		default:
			return AttachmentRelationship.Unspecified;
		}
	}

	public static PdfConformance2 ToStandardKind(PdfStandard a)
	{
		switch (a)
		{
		case PdfStandard.Full:
			return PdfConformance2.Pdf_Full;
		// The general PdfA option maps to Pdf_A_1b, and ToPdfStandard maps it back to PdfA.
		case PdfStandard.PdfA:
			return PdfConformance2.Pdf_A_1b;
		case PdfStandard.PdfX:
			return PdfConformance2.Pdf_X_1a;
		case PdfStandard.PdfSiqQLevelA:
			return PdfConformance2.Pdf_SiqQ_a;
		case PdfStandard.PdfSiqQLevelB:
			return PdfConformance2.PdfSiqQ_b;
		case PdfStandard.PdfA2B:
			return PdfConformance2.Pdf_A_2b;
		case PdfStandard.PdfA3B:
			return PdfConformance2.Pdf_A_3b;
		case PdfStandard.PdfA3U:
			return PdfConformance2.Pdf_A_3u;
		case PdfStandard.PdfA3A:
			return PdfConformance2.Pdf_A_3a;
		default:
			return PdfConformance2.Pdf_Full;
		}
	}

	public static PdfStandard ToPdfStandard(PdfConformance2 a)
	{
		switch (a)
		{
		case PdfConformance2.Pdf_Full:
			return PdfStandard.Full;
		case PdfConformance2.Pdf_A_1b:
			return PdfStandard.PdfA;
		case PdfConformance2.Pdf_X_1a:
			return PdfStandard.PdfX;
		case PdfConformance2.Pdf_SiqQ_a:
			return PdfStandard.PdfSiqQLevelA;
		case PdfConformance2.PdfSiqQ_b:
			return PdfStandard.PdfSiqQLevelB;
		case PdfConformance2.Pdf_A_2b:
			return PdfStandard.PdfA2B;
		case PdfConformance2.Pdf_A_3b:
			return PdfStandard.PdfA3B;
		case PdfConformance2.Pdf_A_3u:
			return PdfStandard.PdfA3U;
		case PdfConformance2.Pdf_A_3a:
			return PdfStandard.PdfA3A;
		default:
			return PdfStandard.Full;
		}
	}

	public static HorizontalAlign2 ToHorizontalAlign(PdfTextHorizontalAlign a)
	{
		switch (a)
		{
		// Default and None match each other in both directions and are also the fallback for
		// unlisted values.
		case PdfTextHorizontalAlign.Default:
			return HorizontalAlign2.None;
		case PdfTextHorizontalAlign.Left:
			return HorizontalAlign2.Left;
		case PdfTextHorizontalAlign.Right:
			return HorizontalAlign2.Right;
		case PdfTextHorizontalAlign.Center:
			return HorizontalAlign2.Center;
		case PdfTextHorizontalAlign.Justify:
			return HorizontalAlign2.Justify;
		default:
			return HorizontalAlign2.None;
		}
	}

	public static PdfTextHorizontalAlign ToPdfHorizontalAlign(HorizontalAlign2 a)
	{
		switch (a)
		{
		case HorizontalAlign2.None:
			return PdfTextHorizontalAlign.Default;
		case HorizontalAlign2.Left:
			return PdfTextHorizontalAlign.Left;
		case HorizontalAlign2.Right:
			return PdfTextHorizontalAlign.Right;
		case HorizontalAlign2.Center:
			return PdfTextHorizontalAlign.Center;
		case HorizontalAlign2.Justify:
			return PdfTextHorizontalAlign.Justify;
		default:
			return PdfTextHorizontalAlign.Default;
		}
	}

	/// <summary>
	/// Unlisted values fall back to Top in both directions.
	/// </summary>
	public static EditMode ToVerticalAlign(PdfTextVerticalAlign a)
	{
		switch (a)
		{
		case PdfTextVerticalAlign.Bottom:
			return EditMode.Bottom;
		case PdfTextVerticalAlign.Middle:
			return EditMode.Middle;
		case PdfTextVerticalAlign.Top:
			return EditMode.Top;
		default:
			return EditMode.Top;
		}
	}

	public static PdfTextVerticalAlign ToPdfVerticalAlign(EditMode a)
	{
		switch (a)
		{
		case EditMode.Bottom:
			return PdfTextVerticalAlign.Bottom;
		case EditMode.Middle:
			return PdfTextVerticalAlign.Middle;
		case EditMode.Top:
			return PdfTextVerticalAlign.Top;
		default:
			return PdfTextVerticalAlign.Top;
		}
	}

	/// <summary>
	/// Unlisted exit modes become UseNone in both directions.
	/// </summary>
	public static FullScreenExitMode ToFullScreenExitMode(PdfViewerFullScreenExitMode a)
	{
		switch (a)
		{
		case PdfViewerFullScreenExitMode.UseNone:
			return FullScreenExitMode.UseNone;
		case PdfViewerFullScreenExitMode.UseOC:
			return FullScreenExitMode.UseOC;
		case PdfViewerFullScreenExitMode.UseOutlines:
			return FullScreenExitMode.UseOutlines;
		case PdfViewerFullScreenExitMode.UseThumbs:
			return FullScreenExitMode.UseThumbs;
		default:
			return FullScreenExitMode.UseNone;
		}
	}

	public static PdfViewerFullScreenExitMode ToPdfFullScreenExitMode(FullScreenExitMode a)
	{
		switch (a)
		{
		case FullScreenExitMode.UseNone:
			return PdfViewerFullScreenExitMode.UseNone;
		case FullScreenExitMode.UseOC:
			return PdfViewerFullScreenExitMode.UseOC;
		case FullScreenExitMode.UseOutlines:
			return PdfViewerFullScreenExitMode.UseOutlines;
		case FullScreenExitMode.UseThumbs:
			return PdfViewerFullScreenExitMode.UseThumbs;
		default:
			return PdfViewerFullScreenExitMode.UseNone;
		}
	}

	public static LocalViewerTextOrder ToTextOrder(PdfViewerTextOrder a)
	{
		// Only R2L yields right-to-left; every other value, L2R included, gives LeftToRight, and
		// the reverse method works the same way.
		if (a == PdfViewerTextOrder.R2L)
		{
			return LocalViewerTextOrder.RightToLeft;
		}
		return LocalViewerTextOrder.LeftToRight;
	}

	public static PdfViewerTextOrder ToPdfTextOrder(LocalViewerTextOrder a)
	{
		if (a == LocalViewerTextOrder.RightToLeft)
		{
			return PdfViewerTextOrder.R2L;
		}
		return PdfViewerTextOrder.L2R;
	}

	/// <summary>
	/// Unlisted layouts become SinglePage in both directions.
	/// </summary>
	public static LocalViewerPageLayout ToPageLayoutKind(PdfViewerPageLayout a)
	{
		switch (a)
		{
		case PdfViewerPageLayout.OneColumn:
			return LocalViewerPageLayout.OneColumn;
		case PdfViewerPageLayout.SinglePage:
			return LocalViewerPageLayout.SinglePage;
		case PdfViewerPageLayout.TwoColumnLeft:
			return LocalViewerPageLayout.TwoColumnLeft;
		case PdfViewerPageLayout.TwoColumnRight:
			return LocalViewerPageLayout.TwoColumnRight;
		default:
			return LocalViewerPageLayout.SinglePage;
		}
	}

	public static PdfViewerPageLayout ToPdfPageLayout(LocalViewerPageLayout a)
	{
		switch (a)
		{
		case LocalViewerPageLayout.OneColumn:
			return PdfViewerPageLayout.OneColumn;
		case LocalViewerPageLayout.SinglePage:
			return PdfViewerPageLayout.SinglePage;
		case LocalViewerPageLayout.TwoColumnLeft:
			return PdfViewerPageLayout.TwoColumnLeft;
		case LocalViewerPageLayout.TwoColumnRight:
			return PdfViewerPageLayout.TwoColumnRight;
		default:
			return PdfViewerPageLayout.SinglePage;
		}
	}

	/// <summary>
	/// Unlisted page modes become UseNone in both directions.
	/// </summary>
	public static LocalViewerPageMode ToPageModeKind(PdfViewerPageMode a)
	{
		switch (a)
		{
		case PdfViewerPageMode.FullScreen:
			return LocalViewerPageMode.FullScreen;
		case PdfViewerPageMode.UseNone:
			return LocalViewerPageMode.UseNone;
		case PdfViewerPageMode.UseOC:
			return LocalViewerPageMode.UseOC;
		case PdfViewerPageMode.UseOutlines:
			return LocalViewerPageMode.UseOutlines;
		case PdfViewerPageMode.UseAttachments:
			return LocalViewerPageMode.UseAttachments;
		case PdfViewerPageMode.UseThumbs:
			return LocalViewerPageMode.UseThumbs;
		default:
			return LocalViewerPageMode.UseNone;
		}
	}

	public static PdfViewerPageMode ToPdfPageMode(LocalViewerPageMode a)
	{
		switch (a)
		{
		case LocalViewerPageMode.FullScreen:
			return PdfViewerPageMode.FullScreen;
		case LocalViewerPageMode.UseNone:
			return PdfViewerPageMode.UseNone;
		case LocalViewerPageMode.UseOC:
			return PdfViewerPageMode.UseOC;
		case LocalViewerPageMode.UseOutlines:
			return PdfViewerPageMode.UseOutlines;
		case LocalViewerPageMode.UseAttachments:
			return PdfViewerPageMode.UseAttachments;
		case LocalViewerPageMode.UseThumbs:
			return PdfViewerPageMode.UseThumbs;
		default:
			return PdfViewerPageMode.UseNone;
		}
	}
}
