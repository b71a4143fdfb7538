/// <summary>
/// Describes a raw pixel buffer by width, height, stride and byte array; the fields are stored as
/// given, with no checks.
/// </summary>
internal class ImageBuffer
{
	public int Height;

	public int Width;

	public int Stride;

	public byte[] Pixels;

	public ImageBuffer(int width, int height, int stride, byte[] pixels)
	{
		Width = width;
		Height = height;
		Stride = stride;
		Pixels = pixels;
	}

	/// <summary>
	/// Prints the dimensions and the pixel byte count, or a fixed text in place of the count when
	/// Pixels is null.
	/// </summary>
	public override string ToString()
	{
		string obj;
		if (Pixels == null)
		{
			obj = StringResolver.Decode(-75500883);
		}
		else
		{
			int num = Pixels.Length;
			obj = num.ToString();
		}
		return StringResolver.Decode(-75500826) + Width + StringResolver.Decode(-75500801) + Height + StringResolver.Decode(-75500918) + Stride + StringResolver.Decode(-75500904) + obj;
	}
}
