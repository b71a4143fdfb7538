/*
 * Creates image sources from an in-memory image or from a file path. It copies an existing source
 * by cloning its inner encoder and carrying over one property. A null input or an empty path
 * throws.
 */
using System;
using System.Drawing;

internal sealed class ImageSourceFactory
{
	public static ImageSource FromImage(Image image)
	{
		if (image != null)
		{
			return new SourceWrapper(new FrameImageEncoder(image));
		}
		throw new Exception(StringResolver.Decode(-75901179));
	}

	public static ImageSource FromPath(string path)
	{
		if (path != null)
		{
			if (path.Length != 0)
			{
				return FromImage(DrawingHelpers.LoadImageFromFile(path));
			}
			throw new Exception(StringResolver.Decode(-75891585));
		}
		throw new Exception(StringResolver.Decode(-75901179));
	}

	public static ImageSource CloneSource(ImageSource source)
	{
		if (source != null)
		{
			// The source must be a SourceWrapper so that its inner encoder can be reached and
			// cloned.
			SourceWrapper wrapper = new SourceWrapper((source as SourceWrapper).GetInnerVp().Clone() as FrameImageEncoder);
			((ImageSource)wrapper).__n60132fc058ed3ae86e85a170(source.__n00956dd03cfca2e064657e94());
			return wrapper;
		}
		throw new Exception(StringResolver.Decode(-75902555));
	}
}
