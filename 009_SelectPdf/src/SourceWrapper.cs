/*
 * Wraps an ImageSource, forwarding image, stream, metafile and scale queries unchanged, and
 * exposes frame and colour-space access when the source is a FrameImageEncoder, to which equality
 * and writing are delegated.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;

internal sealed class SourceWrapper : NamedObjectTable, ImageSource, IResourceProvider2
{
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private ImageSource source;

	/// <summary>
	/// A null source is rejected with an exception.
	/// </summary>
	public SourceWrapper(ImageSource A_1)
	{
		if (A_1 == null)
		{
			throw new Exception(StringResolver.Decode(-75901179L));
		}
		source = A_1;
	}

	/// <summary>
	/// Returns null for any other source type; GetLevel, SetLevel, GetOrder, Equals and WriteTo
	/// call through this result.
	/// </summary>
	public FrameImageEncoder GetInnerVp()
	{
		return source as FrameImageEncoder;
	}

	public void SetInnerVp(FrameImageEncoder A_1)
	{
		if ((object)source != (object)A_1)
		{
			source = A_1;
		}
	}

	public int GetLevel()
	{
		return GetInnerVp().GetCurrentFrame();
	}

	public void SetLevel(int A_1)
	{
		GetInnerVp().SetCurrentFrame(A_1);
	}

	public int GetOrder()
	{
		return GetInnerVp().GetFrameCount();
	}

	public PdfObject AsControl()
	{
		return source as PdfObject;
	}

	public Image GetImage()
	{
		return source.GetImage();
	}

	public int GetIndex()
	{
		return source.GetIndex();
	}

	public int GetCount2()
	{
		return source.GetCount2();
	}

	public bool IsEnabled3()
	{
		return source.IsEnabled3();
	}

	public Metafile GetMetafile()
	{
		return source.GetMetafile();
	}

	public MemoryStream GetStream()
	{
		return source.GetStream();
	}

	public bool HasData()
	{
		return source.HasData();
	}

	public void SetSource(Document2 A_1)
	{
		source.SetSource(A_1);
	}

	public float GetScale()
	{
		return source.GetScale();
	}

	public float GetRatio()
	{
		return source.GetRatio();
	}

	/// <summary>
	/// A direct cast, so another source type raises InvalidCastException.
	/// </summary>
	protected internal string GetText()
	{
		return ((FrameImageEncoder)source).GetColorSpaceText();
	}

	protected internal void SetText(string A_1)
	{
		((FrameImageEncoder)source).SetColorSpaceName(A_1);
	}

	public override int GetHashCode()
	{
		return base.GetHashCode();
	}

	public override bool Equals(object A_1)
	{
		SourceWrapper other = A_1 as SourceWrapper;
		if (other == null)
		{
			return false;
		}
		// Non-wrappers are unequal; wrappers compare inner encoders with IsEquivalentTo,
		// or their sources by reference when this source is not an encoder.
		FrameImageEncoder inner = GetInnerVp();
		if (inner == null)
		{
			return (object)source == (object)other.source;
		}
		return inner.IsEquivalentTo(other.GetInnerVp());
	}

	public override void WriteTo(CompressingWriter A_1)
	{
		if (A_1 == null)
		{
			throw new Exception(StringResolver.Decode(-75901179L));
		}
		GetInnerVp().WriteTo(A_1);
	}
}
