/*
 * Provides static helpers for a PDF writer: unit conversion, text escaping, bounds of points and
 * Bezier curves, stream, file, resource and image I/O, and invariant number formatting and
 * parsing. The static constructor measures the screen resolution once and fills the unitFactors
 * table, so ToPixels, FromPixels and ConvertUnits always divide or multiply by the same per-unit
 * factors. The curve-span methods call SolveQuadratic and EvaluateCubicBezier to find where each
 * cubic segment turns. Most other helpers stand alone, reject null input with an Exception whose
 * message comes from StringResolver.Decode, and keep no state between calls.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Globalization;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;

internal sealed class DrawingHelpers
{
	/// <summary>
	/// Pixels per one unit, indexed by (int)MeasureUnit; the static constructor fills it before any
	/// member runs, so the conversion helpers never see it null.
	/// </summary>
	private static float[] unitFactors = null;

	public static string EscapableChars = StringResolver.Decode(-75581564);

	public static string ReservedChars = StringResolver.Decode(-75897924);

	/// <summary>
	/// Compiled once and shared by every ExtractCaptureGroups call; matching ignores case.
	/// </summary>
	private static Regex captureRegex = new Regex(StringResolver.Decode(-75898033), RegexOptions.Compiled | RegexOptions.IgnoreCase);

	/// <summary>
	/// Works out dots per inch from a 1x1 bitmap's Graphics, then stores each unit's factor as a
	/// fraction of that resolution.
	/// </summary>
	static DrawingHelpers()
	{
		Bitmap bitmap = new Bitmap(1, 1);
		using (Graphics graphics = Graphics.FromImage(bitmap))
		{
			PointF[] points = new PointF[1]
			{
				new PointF(1f, 1f)
			};
			float dpi;
			if (RuntimeInformation.IsOSPlatform(OSPlatform.Windows))
			{
				// The container maps one pixel to one pixel, so after PageUnit becomes Inch,
				// transforming page point (1,1) to device space gives the pixels in one inch as
				// the X value.
				GraphicsContainer container = graphics.BeginContainer(new Rectangle(0, 0, 1, 1), new Rectangle(0, 0, 1, 1), GraphicsUnit.Pixel);
				graphics.PageUnit = GraphicsUnit.Inch;
				graphics.TransformPoints(CoordinateSpace.Device, CoordinateSpace.Page, points);
				graphics.EndContainer(container);
				dpi = points[0].X;
			}
			else
			{
				// Elsewhere the horizontal resolution reported by the Graphics is used directly.
				dpi = graphics.DpiX;
			}
			// At 96 dpi the entries are 1.28, 0.32, 96, about 3.78, about 37.8, 1 and about 1.333;
			// entry 5 is 1, so a value in that unit is already in pixels.
			unitFactors = new float[7]
			{
				dpi / 75f,
				dpi / 300f,
				dpi,
				dpi / 25.4f,
				dpi / 2.54f,
				1f,
				dpi / 72f
			};
		}
		bitmap.Dispose();
	}

	public static void SaveBytesToFile(string path, byte[] data)
	{
		if (path == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (path.Length == 0)
		{
			throw new Exception(StringResolver.Decode(-75891585));
		}
		if (data == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		using FileStream fileStream = File.Create(path);
		fileStream.Write(data, 0, data.Length);
		fileStream.Flush();
	}

	public static Font2 ApplyKerning(Font2 font)
	{
		if (font == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		return ApplyKerning(font, kerned: false);
	}

	/// <summary>
	/// Only ever switches kerning on: a font already kerned keeps it, so passing false never clears
	/// it, and the one-argument overload leaves the flag as it was.
	/// </summary>
	public static Font2 ApplyKerning(Font2 font, bool kerned)
	{
		if (font == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		// Reaches the underlying FontBase through the TextMetricsProxy view of the font; the flag
		// is read and set on that source object.
		FontBase fontBase = ((object)font as TextMetricsProxy).GetSource() as FontBase;
		if (!fontBase.GetKerned())
		{
			fontBase.SetKerned(kerned);
		}
		return font;
	}

	/// <summary>
	/// Turns each CR into the two characters backslash and r and each LF into backslash and n; all
	/// other characters are copied unchanged, so "a\r\nb" becomes a, \, r, \, n, b.
	/// </summary>
	public static string EscapeNewlines(string text)
	{
		if (text == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		StringBuilder stringBuilder = new StringBuilder();
		int i = 0;
		int length = text.Length;
		while (i < length)
		{
			if (text[i] == '\r')
			{
				stringBuilder.Append('\\');
				stringBuilder.Append('r');
			}
			else if (text[i] == '\n')
			{
				stringBuilder.Append('\\');
				stringBuilder.Append('n');
			}
			else
			{
				stringBuilder.Append(text[i]);
			}
			i++;
		}
		return stringBuilder.ToString();
	}

	/// <summary>
	/// Each dimension keeps the larger of the given size and the distance computed from the point:
	/// with size.Width 100, extra.Width 20 and point.X 250 the width is max(100, 170) = 170, while
	/// point.X 150 gives max(100, 70) = 100.
	/// </summary>
	public static SizeF MaxSizeFromPoint(PointF point, SizeF size, SizeF extra)
	{
		float width = Math.Max(size.Width, point.X - size.Width + extra.Width);
		float height = Math.Max(size.Height, point.Y - size.Height + extra.Height);
		return new SizeF(width, height);
	}

	/// <summary>
	/// Returns 0 when the character at index is not CR or LF, 1 for a single break, and 2 when the
	/// following character is also CR or LF, so "\r\n" and "\n\n" both count 2; index must lie
	/// inside text.
	/// </summary>
	public static int CountLineBreakAt(string text, int index)
	{
		if (text == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		int count = 0;
		char current = text[index];
		bool hasNext = text.Length > index + 1;
		if (current == '\r' || current == '\n')
		{
			count++;
			if (hasNext)
			{
				char next = text[index + 1];
				if (next == '\r' || next == '\n')
				{
					count++;
				}
			}
		}
		return count;
	}

	/// <summary>
	/// Only the ASCII space counts; tabs and other white space return false.
	/// </summary>
	public static bool IsSpaceChar(char value)
	{
		return value == ' ';
	}

	public static bool IsLineBreakChar(char value)
	{
		if (value != '\r')
		{
			return value == '\n';
		}
		return true;
	}

	/// <summary>
	/// True only for a one-character string that is CR or LF, so "\r\n" returns false.
	/// </summary>
	public static bool IsSingleLineBreak(string text)
	{
		if (text == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (text.Length != 1)
		{
			return false;
		}
		return IsLineBreakChar(text[0]);
	}

	public static string FormatHexCode(int code)
	{
		string hex = Convert.ToString(code, 16);
		// Left-pads the lowercase hex digits to five characters with the first 5 - hex.Length
		// characters of a decoded string and appends a second decoded string; code 0x41 gives
		// "41", so three padding characters are taken.
		return StringResolver.Decode(-75601229).Substring(0, 5 - hex.Length) + hex + StringResolver.Decode(-75684059);
	}

	public static string ReadResourceText(Assembly assembly, string resourceName)
	{
		if (assembly == null)
		{
			throw new Exception(StringResolver.Decode(-75898002));
		}
		if (resourceName == null)
		{
			throw new Exception(StringResolver.Decode(-75897995));
		}
		if (resourceName == string.Empty)
		{
			throw new Exception(StringResolver.Decode(-75898070));
		}
		// Delegates with ASCII, so bytes above 127 in the resource do not come back as their
		// original characters.
		return ReadResourceTextWithEncoding(assembly, resourceName, Encoding.ASCII);
	}

	public static string ReadResourceTextWithEncoding(Assembly assembly, string resourceName, Encoding encoding)
	{
		if (assembly == null)
		{
			throw new Exception(StringResolver.Decode(-75898002));
		}
		if (resourceName == null)
		{
			throw new Exception(StringResolver.Decode(-75898680));
		}
		if (resourceName == string.Empty)
		{
			throw new Exception(StringResolver.Decode(-75898650));
		}
		// Decodes the whole manifest resource stream with the given encoding and closes the reader
		// before returning.
		StreamReader reader = new StreamReader(assembly.GetManifestResourceStream(resourceName), encoding);
		string result = reader.ReadToEnd();
		reader.Close();
		return result;
	}

	public static Image LoadResourceImage(Assembly assembly, string resourceName)
	{
		if (assembly == null)
		{
			throw new Exception(StringResolver.Decode(-75898002));
		}
		if (resourceName == null)
		{
			throw new Exception(StringResolver.Decode(-75898680));
		}
		if (resourceName == string.Empty)
		{
			throw new Exception(StringResolver.Decode(-75898650));
		}
		Stream manifestResourceStream = assembly.GetManifestResourceStream(resourceName);
		// A resource name not found in the assembly yields null rather than an exception.
		if (manifestResourceStream == null)
		{
			return null;
		}
		return Image.FromStream(manifestResourceStream);
	}

	/// <summary>
	/// These four helpers pick the extreme X or Y among four points, as the corners of a
	/// transformed rectangle, in two pairwise comparisons.
	/// </summary>
	public static float MaxPointX(PointF point1, PointF point2, PointF point3, PointF point4)
	{
		float max1 = Math.Max(point1.X, point2.X);
		float max2 = Math.Max(point3.X, point4.X);
		return Math.Max(max1, max2);
	}

	public static float MaxPointY(PointF point1, PointF point2, PointF point3, PointF point4)
	{
		float max1 = Math.Max(point1.Y, point2.Y);
		float max2 = Math.Max(point3.Y, point4.Y);
		return Math.Max(max1, max2);
	}

	public static float MinPointX(PointF point1, PointF point2, PointF point3, PointF point4)
	{
		float min1 = Math.Min(point1.X, point2.X);
		float min2 = Math.Min(point3.X, point4.X);
		return Math.Min(min1, min2);
	}

	public static float MinPointY(PointF point1, PointF point2, PointF point3, PointF point4)
	{
		float min1 = Math.Min(point1.Y, point2.Y);
		float min2 = Math.Min(point3.Y, point4.Y);
		return Math.Min(min1, min2);
	}

	/// <summary>
	/// The four array helpers do a single linear scan from the first element and return -1 for an
	/// empty array, so an empty array gives a span of 0 in ArrayBoundsSize.
	/// </summary>
	public static float MaxXOfArray(PointF[] points)
	{
		if (points == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (points.Length == 0)
		{
			return -1f;
		}
		float x = points[0].X;
		int i = 1;
		int count = points.Length;
		for (; i < count; i++)
		{
			if (points[i].X > x)
			{
				x = points[i].X;
			}
		}
		return x;
	}

	public static float MaxYOfArray(PointF[] points)
	{
		if (points == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (points.Length == 0)
		{
			return -1f;
		}
		float y = points[0].Y;
		int i = 1;
		int count = points.Length;
		for (; i < count; i++)
		{
			if (points[i].Y > y)
			{
				y = points[i].Y;
			}
		}
		return y;
	}

	public static float MinXOfArray(PointF[] points)
	{
		if (points == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (points.Length == 0)
		{
			return -1f;
		}
		float x = points[0].X;
		int i = 1;
		int count = points.Length;
		for (; i < count; i++)
		{
			if (points[i].X < x)
			{
				x = points[i].X;
			}
		}
		return x;
	}

	public static float MinYOfArray(PointF[] points)
	{
		if (points == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (points.Length == 0)
		{
			return -1f;
		}
		float y = points[0].Y;
		int i = 1;
		int count = points.Length;
		for (; i < count; i++)
		{
			if (points[i].Y < y)
			{
				y = points[i].Y;
			}
		}
		return y;
	}

	/// <summary>
	/// Width and height of the axis-aligned box around four points; for corners (0,0), (10,0),
	/// (10,5), (0,5) the result is 10 by 5.
	/// </summary>
	public static SizeF BoundsSizeOfPoints(PointF point1, PointF point2, PointF point3, PointF point4)
	{
		float minX = MinPointX(point1, point2, point3, point4);
		float minY = MinPointY(point1, point2, point3, point4);
		float maxX = MaxPointX(point1, point2, point3, point4);
		float maxY = MaxPointY(point1, point2, point3, point4);
		float width = Math.Abs(maxX - minX);
		float height = Math.Abs(maxY - minY);
		return new SizeF(width, height);
	}

	public static SizeF ArrayBoundsSize(PointF[] points)
	{
		if (points == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		float minX = MinXOfArray(points);
		float minY = MinYOfArray(points);
		float maxX = MaxXOfArray(points);
		float maxY = MaxYOfArray(points);
		float width = Math.Abs(maxX - minX);
		float height = Math.Abs(maxY - minY);
		return new SizeF(width, height);
	}

	/// <summary>
	/// An Image on the source takes precedence and is re-encoded as JPEG; otherwise the buffered
	/// MemoryStream is copied as is, and when both are null nothing is written.
	/// </summary>
	public static void WriteContentToStream(Stream stream, ImageSource source)
	{
		if (source == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (stream == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (source.GetImage() != null)
		{
			SaveImageAsJpeg(stream, source.GetImage());
		}
		else if (source.GetMemoryStream() != null)
		{
			source.GetMemoryStream().WriteTo(stream);
		}
	}

	public static void SaveImageAsJpeg(Stream stream, Image image)
	{
		if (image == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (stream == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		image.Save(stream, ImageFormat.Jpeg);
	}

	public static string ReadStreamAsText(Stream stream, Encoding encoding)
	{
		if (stream == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		// Reads the bytes through ReadStreamBytes, so it follows that method's rule about the
		// current position and leaves the position where it was.
		return new string(encoding.GetChars(ReadStreamBytes(stream)));
	}

	/// <summary>
	/// Maps each byte to the char with the same code, which is the ISO-8859-1 mapping: byte 0xE9
	/// becomes U+00E9.
	/// </summary>
	public static string BytesToLatin1String(byte[] data)
	{
		if (data == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		char[] chars = new char[data.Length];
		int i = 0;
		int count = data.Length;
		while (i < count)
		{
			chars[i] = (char)data[i];
			i++;
		}
		return new string(chars);
	}

	/// <summary>
	/// Sizes one buffer for the optional byte order mark plus the UTF-16 big-endian text and writes
	/// the text after the mark; "AB" with the preamble gives FE FF 00 41 00 42.
	/// </summary>
	public static byte[] GetBigEndianBytes(string text, bool includePreamble)
	{
		if (text == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		int byteCount = Encoding.BigEndianUnicode.GetByteCount(text);
		byte[] preamble = null;
		int offset = 0;
		if (includePreamble)
		{
			preamble = Encoding.BigEndianUnicode.GetPreamble();
			offset = preamble.Length;
			byteCount += offset;
		}
		byte[] result = new byte[byteCount];
		if (includePreamble)
		{
			preamble.CopyTo(result, 0);
		}
		Encoding.BigEndianUnicode.GetBytes(text, 0, text.Length, result, offset);
		return result;
	}

	public static Image LoadImageFromFile(string path)
	{
		if (path == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (path.Length == 0)
		{
			throw new Exception(StringResolver.Decode(-75891585));
		}
		// Stays null when no file exists at the path, so callers must handle a null image.
		Image result = null;
		string fullPath = Path.GetFullPath(path);
		string directoryName = Path.GetDirectoryName(fullPath);
		// The parent directory of the resolved path is created when it is absent, before the file
		// test runs.
		if (!Directory.Exists(directoryName))
		{
			Directory.CreateDirectory(directoryName);
		}
		if (File.Exists(fullPath))
		{
			try
			{
				result = Image.FromFile(fullPath);
			}
			catch (FileNotFoundException)
			{
				throw;
			}
			catch (Exception)
			{
				throw;
			}
		}
		return result;
	}

	public static byte[] ReadStreamBytes(Stream stream)
	{
		if (stream == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		return ReadStreamBytesOrLength(stream, wholeStream: false);
	}

	/// <summary>
	/// Reads from the start of the stream and then restores the original position; the byte count
	/// is the current position when it is non-zero, otherwise the whole length, unless wholeStream
	/// forces the whole length.
	/// </summary>
	public static byte[] ReadStreamBytesOrLength(Stream stream, bool wholeStream)
	{
		long originalPosition = 0L;
		if (stream == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		originalPosition = stream.Position;
		// For a 100-byte stream at position 10 this gives 10 bytes; at position 0 it gives all
		// 100.
		long length = (stream.Position != 0) ? stream.Position : stream.Length;
		long selectedLength = (wholeStream ? stream.Length : length);
		length = selectedLength;
		byte[] buffer = new byte[length];
		stream.Position = 0L;
		stream.Read(buffer, 0, (int)length);
		stream.Position = originalPosition;
		return buffer;
	}

	/// <summary>
	/// Scales each 0 to 255 channel into the 0 to 1 range, so R 255, G 128, B 0 becomes about 1,
	/// 0.502 and 0, each wrapped in a DoubleOperand; alpha is dropped.
	/// </summary>
	public static ImageFrameCollection ColorToVector(Color color)
	{
		float[] components = new float[3];
		components[0] = (float)color.R / 255f;
		components[1] = (float)color.G / 255f;
		components[2] = (float)color.B / 255f;
		DoubleOperand[] operands = new DoubleOperand[3];
		for (int i = 0; i < operands.Length; i++)
		{
			operands[i] = new DoubleOperand(components[i]);
		}
		return new ImageFrameCollection((ICollection)operands);
	}

	public static string LongToInvariantString(long value)
	{
		// The invariant culture keeps the output independent of the thread culture, for example
		// always a period as the decimal separator.
		return value.ToString(StringResolver.Decode(-75575557), CultureInfo.InvariantCulture);
	}

	public static string FloatToInvariantString(float value)
	{
		return value.ToString(StringResolver.Decode(-75898723), CultureInfo.InvariantCulture);
	}

	public static string DoubleToInvariantString(double value)
	{
		return value.ToString(StringResolver.Decode(-75898723), CultureInfo.InvariantCulture);
	}

	/// <summary>
	/// Scans back from the end while characters are '\0'; checkedCount counts only the trailing
	/// null characters.
	/// </summary>
	public static string TrimTrailingNulls(char[] chars)
	{
		int checkedCount = 0;
		// For {'a','b','\0','\0'} the checks hit index 3, 2 and then 1, leaving checkedCount 2, so
		// the length is 4 - 2 = 2 and the result is "ab".
		while (checkedCount < chars.Length && chars[chars.Length - 1 - checkedCount] == '\0')
		{
			checkedCount++;
		}
		return new string(chars, 0, chars.Length - checkedCount);
	}

	public static float ParseFloatInvariant(string text)
	{
		double result = 0.0;
		// A failed parse leaves result at 0, so text that cannot be parsed returns 0f rather than
		// throwing.
		double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, out result);
		return (float)result;
	}

	public static int ParseIntInvariant(string text)
	{
		double result = 0.0;
		// Parsed as a double under the Integer style, then truncated by the cast; "12" gives 12,
		// while "1.5" is rejected by that style and gives 0.
		double.TryParse(text, NumberStyles.Integer, CultureInfo.InvariantCulture, out result);
		return (int)result;
	}

	internal static int WriteStringToByteWriter(string text, BufferedPayload payload)
	{
		if (text == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (payload == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		payload.WriteString(text);
		// The returned count is text.Length in characters, whatever number of bytes the payload
		// writes.
		return text.Length;
	}

	internal static long ReadEncodedLong(byte[] data, CompressingWriter writer)
	{
		if (data == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (writer == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		return writer.WriteBytes(data);
	}

	/// <summary>
	/// CR is replaced by a decoded string, LF is kept as is, and '(' , ')' and '\' (bytes 40, 41,
	/// 92) get a decoded prefix; every other byte becomes the char with the same code.
	/// </summary>
	public static string BytesToEscapedText(byte[] data)
	{
		if (data == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		StringBuilder stringBuilder = new StringBuilder();
		for (int i = 0; i < data.Length; i++)
		{
			byte b = data[i];
			char c = (char)b;
			switch (b)
			{
			case 13:
				stringBuilder.Append(StringResolver.Decode(-75517644));
				break;
			case 10:
				stringBuilder.Append('\n');
				break;
			default:
				// (uint)(b - 40) <= 1 holds only for 40 and 41, because smaller bytes wrap around
				// to huge unsigned values.
				if ((uint)(b - 40) <= 1u || b == 92)
				{
					stringBuilder.Append(StringResolver.Decode(-75673235) + c);
				}
				else
				{
					stringBuilder.Append(c);
				}
				break;
			}
		}
		return stringBuilder.ToString();
	}

	/// <summary>
	/// Same mapping as BytesToEscapedText but on characters: CR uses the same decoded replacement,
	/// and parentheses and backslash get a literal backslash before them, so "a(b)" becomes
	/// "a\(b\)".
	/// </summary>
	public static string EscapeLiteralText(string text)
	{
		if (text == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (text == string.Empty)
		{
			return text;
		}
		StringBuilder stringBuilder = new StringBuilder();
		foreach (char c in text)
		{
			switch (c)
			{
			case '\r':
				stringBuilder.Append(StringResolver.Decode(-75517644));
				break;
			case '\n':
				stringBuilder.Append('\n');
				break;
			case '(':
			case ')':
			case '\\':
				stringBuilder.Append('\\').Append(c);
				break;
			default:
				stringBuilder.Append(c);
				break;
			}
		}
		return stringBuilder.ToString();
	}

	public static double DegreesToRadians(float degrees)
	{
		// Multiplies by pi / 180, so 180 degrees gives about 3.14159; RadiansToDegrees uses the
		// reciprocal.
		return 0.017453292519943295 * degrees;
	}

	public static double RadiansToDegrees(float radians)
	{
		return 57.29577951308232 * radians;
	}

	public static bool HasNonAsciiChars(string text)
	{
		if (text == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		// UTF-8 uses exactly one byte per character only for code points below 128, so any other
		// character makes the byte count exceed the length.
		return Encoding.UTF8.GetByteCount(text) != text.Length;
	}

	public static string RoundTripBigEndian(string text)
	{
		if (text == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		// Each byte of the UTF-16 big-endian form, byte order mark included, becomes one char, so
		// "hi" yields six chars: the two mark bytes and then 0, 'h', 0, 'i'.
		byte[] bytes = GetBigEndianBytes(text, includePreamble: true);
		char[] chars = new char[bytes.Length];
		bytes.CopyTo(chars, 0);
		return new string(chars);
	}

	public static byte[] EncodeStringBytes(string text)
	{
		if (text == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		// Pure ASCII text keeps one byte per character; anything else is written as UTF-16
		// big-endian with its byte order mark.
		if (HasNonAsciiChars(text))
		{
			return GetBigEndianBytes(text, true);
		}
		return Encoding.ASCII.GetBytes(text);
	}

	public static float MinOfThree(float first, float second, float third)
	{
		return Math.Min(first, Math.Min(second, third));
	}

	/// <summary>
	/// Multiplies by the unit's factor from the table; at 96 dpi, 72 in the unit whose factor is
	/// dpi / 72 gives 96 pixels.
	/// </summary>
	public static float ToPixels(float value, MeasureUnit unit)
	{
		return value * unitFactors[(int)unit];
	}

	public static float FromPixels(float value, MeasureUnit unit)
	{
		return value / unitFactors[(int)unit];
	}

	/// <summary>
	/// Goes through pixels, so both units share the same resolution: at 96 dpi, 25.4 in the dpi /
	/// 25.4 unit becomes 96 pixels and then 1 in the dpi unit.
	/// </summary>
	public static float ConvertUnits(float value, MeasureUnit fromUnit, MeasureUnit toUnit)
	{
		float pixels = ToPixels(value, fromUnit);
		return FromPixels(pixels, toUnit);
	}

	public static string AddPrefix(string text)
	{
		if (text == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (text.Length == 0)
		{
			throw new Exception(StringResolver.Decode(-75891585));
		}
		return StringResolver.Decode(-75671065) + text;
	}

	/// <summary>
	/// Both roots are set only when a is non-zero and the discriminant is not negative, root1 being
	/// the smaller for positive a; a = 1, b = -3, c = 2 gives 1 and 2.
	/// </summary>
	public static bool SolveQuadratic(float a, float b, float c, out float root1, out float root2)
	{
		root1 = 0f;
		root2 = 0f;
		if (a != 0f)
		{
			float discriminant = b * b - 4f * a * c;
			if (discriminant >= 0f)
			{
				root1 = (0f - b - (float)Math.Sqrt(discriminant)) / (2f * a);
				root2 = (0f - b + (float)Math.Sqrt(discriminant)) / (2f * a);
				return true;
			}
			return false;
		}
		// With a zero the equation is linear and both roots are -c / b; with a and b both zero
		// there is no root and both outputs stay 0.
		if (b != 0f)
		{
			root1 = 0f - c / b;
			root2 = 0f - c / b;
			return true;
		}
		return false;
	}

	public static float CurveSpanXFromCoords(float x, float y, PathSegment2[] segments, out float minX)
	{
		PointF start = new PointF(x, y);
		return CurveSpanXFromPoint(start, segments, out minX);
	}

	/// <summary>
	/// Walks the segments from the start point, growing the X range with each segment's end point
	/// and, for Bezier segments, with the turning points inside the segment; returns the width and
	/// passes the left edge out in minX.
	/// </summary>
	public static float CurveSpanXFromPoint(PointF start, PathSegment2[] segments, out float minX)
	{
		if (segments == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		float maxX = start.X;
		minX = start.X;
		float previousX = start.X;
		// extremum1 and extremum2 keep their last values between segments; those values are
		// already inside the range, so reusing them cannot widen it.
		float extremum1 = minX;
		float extremum2 = maxX;
		int i = 0;
		int count = segments.Length;
		while (i < count)
		{
			if (segments[i].Kind() == PathPointType2.Bezier)
			{
				float control1 = segments[i].FirstPoint().X;
				float control2 = segments[i].SecondPoint().X;
				float end = segments[i].ThirdPoint().X;
				// a, b and c are the coefficients of the Bezier derivative in t, so its roots are
				// the parameters where X stops rising or falling.
				float a = 3f * (control1 - previousX) + 6f * (control1 - control2) - 3f * (control2 - end);
				float b = -6f * (control1 - previousX) - 6f * (control1 - control2);
				float c = 3f * (control1 - previousX);
				// A false return leaves both t at 0, which evaluates to the segment's start, a
				// value already inside the range.
				SolveQuadratic(a, b, c, out var t1, out var t2);
				// Only roots with t in [0, 1] lie on the segment itself; roots outside it are
				// ignored.
				if (t1 <= 1f && t1 >= 0f)
				{
					extremum1 = EvaluateCubicBezier(previousX, control1, control2, end, t1);
				}
				if (t2 <= 1f && t2 >= 0f)
				{
					extremum2 = EvaluateCubicBezier(previousX, control1, control2, end, t2);
				}
				if (minX > extremum1)
				{
					minX = extremum1;
				}
				if (minX > extremum2)
				{
					minX = extremum2;
				}
				if (maxX < extremum1)
				{
					maxX = extremum1;
				}
				if (maxX < extremum2)
				{
					maxX = extremum2;
				}
			}
			PointF endPoint = segments[i].ThirdPoint();
			if (minX > endPoint.X)
			{
				minX = endPoint.X;
			}
			if (maxX < endPoint.X)
			{
				maxX = endPoint.X;
			}
			// The end of this segment is the start for the next one.
			previousX = endPoint.X;
			i++;
		}
		return maxX - minX;
	}

	/// <summary>
	/// Builds a one-segment array from the three points and returns its vertical span from start;
	/// the minimum is discarded.
	/// </summary>
	public static float SegmentSpanY(PointF start, PointF control1, PointF control2, PointF end)
	{
		PathSegment2[] segments = new PathSegment2[1]
		{
			new PathSegment2(control1, control2, end)
		};
		float minY;
		return CurveSpanYFromPoint(start, segments, out minY);
	}

	public static float CurveSpanYFromCoords(float x, float y, PathSegment2[] segments, out float minY)
	{
		PointF start = new PointF(x, y);
		return CurveSpanYFromPoint(start, segments, out minY);
	}

	/// <summary>
	/// Mirror of CurveSpanXFromPoint on Y, except the turning points are used only when
	/// SolveQuadratic reports roots.
	/// </summary>
	public static float CurveSpanYFromPoint(PointF start, PathSegment2[] segments, out float minY)
	{
		float maxY = start.Y;
		minY = start.Y;
		float previousY = start.Y;
		float extremum1 = minY;
		float extremum2 = maxY;
		for (int i = 0; i < segments.Length; i++)
		{
			if (segments[i].Kind() == PathPointType2.Bezier)
			{
				float control1 = segments[i].FirstPoint().Y;
				float control2 = segments[i].SecondPoint().Y;
				float end = segments[i].ThirdPoint().Y;
				float a = 3f * (control1 - previousY) + 6f * (control1 - control2) - 3f * (control2 - end);
				float b = -6f * (control1 - previousY) - 6f * (control1 - control2);
				float c = 3f * (control1 - previousY);
				if (SolveQuadratic(a, b, c, out var t1, out var t2))
				{
					if (t1 <= 1f && t1 >= 0f)
					{
						extremum1 = EvaluateCubicBezier(previousY, control1, control2, end, t1);
					}
					if (t2 <= 1f && t2 >= 0f)
					{
						extremum2 = EvaluateCubicBezier(previousY, control1, control2, end, t2);
					}
				}
				if (minY > extremum1)
				{
					minY = extremum1;
				}
				if (minY > extremum2)
				{
					minY = extremum2;
				}
				if (maxY < extremum1)
				{
					maxY = extremum1;
				}
				if (maxY < extremum2)
				{
					maxY = extremum2;
				}
			}
			PointF endPoint = segments[i].ThirdPoint();
			if (minY > endPoint.Y)
			{
				minY = endPoint.Y;
			}
			if (maxY < endPoint.Y)
			{
				maxY = endPoint.Y;
			}
			previousY = endPoint.Y;
		}
		return maxY - minY;
	}

	/// <summary>
	/// Bernstein form of a cubic Bezier in one coordinate: t = 0 gives p0, t = 1 gives p3, and for
	/// p0..p3 = 0, 0, 10, 10 at t = 0.5 the value is 5.
	/// </summary>
	public static float EvaluateCubicBezier(float p0, float p1, float p2, float p3, float t)
	{
		float inverse = 1f - t;
		float tSquared = t * t;
		float inverseSquared = inverse * inverse;
		return inverse * inverseSquared * p0 + 3f * t * inverseSquared * p1 + 3f * tSquared * inverse * p2 + t * tSquared * p3;
	}

	public static string[] ExtractCaptureGroups(string text)
	{
		if (text == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		MatchCollection matchCollection = captureRegex.Matches(text);
		ArrayList arrayList = new ArrayList();
		int i = 0;
		int count = matchCollection.Count;
		while (i < count)
		{
			Match match = matchCollection[i];
			// Matches without a first capture group add nothing, so the array holds one entry per
			// capturing match.
			if (match.Groups.Count >= 2)
			{
				arrayList.Add(match.Groups[1].Value);
			}
			i++;
		}
		return (string[])arrayList.ToArray(typeof(string));
	}

	public static string EnumToName(Enum value)
	{
		return value.ToString();
	}

	/// <summary>
	/// Copies the matrix Elements in their order (m11, m12, m21, m22, dx, dy) into a PdfArray of
	/// DoubleOperand items.
	/// </summary>
	public static PdfArray MatrixToValueList(Matrix matrix)
	{
		if (matrix == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		PdfArray pdfArray = new PdfArray();
		int i = 0;
		int count = matrix.Elements.Length;
		while (i < count)
		{
			pdfArray.AddItem(new DoubleOperand(matrix.Elements[i]));
			i++;
		}
		return pdfArray;
	}

	/// <summary>
	/// Returns the four outer corners and then the four corners inset by the margins, each set
	/// going top-left, top-right, bottom-right, bottom-left; rectangle (0,0,100,50) with margins
	/// 10, 5, 10, 5 gives inner corners (10,5), (90,5), (90,45), (10,45).
	/// </summary>
	public static PointF[] RectangleFrameVertices(RectangleF rectangle, float left, float top, float right, float bottom)
	{
		SizeF size = rectangle.Size;
		PointF location = rectangle.Location;
		float outerLeft = location.X;
		float outerRight = outerLeft + size.Width;
		float innerLeft = outerLeft + left;
		float innerRight = outerRight - right;
		float outerTop = location.Y;
		float outerBottom = outerTop + size.Height;
		float innerTop = outerTop + top;
		float innerBottom = outerBottom - bottom;
		return new PointF[8]
		{
			new PointF(outerLeft, outerTop),
			new PointF(outerRight, outerTop),
			new PointF(outerRight, outerBottom),
			new PointF(outerLeft, outerBottom),
			new PointF(innerLeft, innerTop),
			new PointF(innerRight, innerTop),
			new PointF(innerRight, innerBottom),
			new PointF(innerLeft, innerBottom)
		};
	}

	public static float RoundToThousandth(float value)
	{
		return (float)Math.Round((double)value, 3);
	}

	/// <summary>
	/// Names are matched case-insensitively; any parse failure returns false and leaves result
	/// unchanged.
	/// </summary>
	public static bool TryParseEnum(Type enumType, string text, ref Enum result)
	{
		if (enumType == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (text == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		try
		{
			result = (Enum)Enum.Parse(enumType, text, true);
		}
		catch (Exception)
		{
			return false;
		}
		return true;
	}

	public static void NoOpText(string text)
	{
	}

	public static void NoOpMessage(string message)
	{
	}

	/// <summary>
	/// The result holds first followed by second: {1,2} and {3} give {1,2,3}.
	/// </summary>
	public static byte[] ConcatBytes(byte[] first, byte[] second)
	{
		if (first == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (second == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		byte[] result = new byte[first.Length + second.Length];
		first.CopyTo(result, 0);
		second.CopyTo(result, first.Length);
		return result;
	}

	/// <summary>
	/// Accepts null (as 0), boxed int or double, FixedValue via Value() and DoubleOperand via
	/// GetScale(); any other type, a boxed float included, throws InvalidCastException.
	/// </summary>
	internal static double ObjectToDouble(object value)
	{
		if (value == null)
		{
			return 0.0;
		}
		return (!(value is int)) ? ((value is double) ? ((double)value) : ((value is FixedValue) ? (value as FixedValue).Value() : ((!(value is DoubleOperand)) ? throw new InvalidCastException(StringResolver.Decode(-75898705)) : (value as DoubleOperand).GetScale()))) : ((int)value);
	}

	public static Image DecodeBase64Image(string base64)
	{
		if (base64 == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		// Invalid base64 makes Convert.FromBase64String throw before any image is built.
		byte[] data = Convert.FromBase64String(base64);
		Image result = null;
		// The stream stays open, as Image.FromStream needs it for the image's lifetime.
		MemoryStream memoryStream = new MemoryStream();
		memoryStream.Write(data, 0, data.Length);
		memoryStream.Position = 0L;
		result = Image.FromStream(memoryStream);
		return result;
	}

	public static string EncodeImageToBase64(Image image)
	{
		if (image == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		string result = string.Empty;
		using (MemoryStream memoryStream = new MemoryStream())
		{
			// Always encoded as PNG, whatever the image's original format.
			image.Save(memoryStream, ImageFormat.Png);
			string text = Convert.ToBase64String(memoryStream.ToArray());
			memoryStream.Close();
			result = text;
		}
		return result;
	}

	public static object[] ValidateObjectArray(object[] values)
	{
		if (values == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		return values;
	}

	/// <summary>
	/// A backslash takes the next character through UnescapeChar, so "a\nb" written with a real
	/// backslash yields bytes 97, 10, 98; every other character is cast straight to a byte.
	/// </summary>
	public static byte[] ParseEscapedBytes(string text)
	{
		int length = text.Length;
		ArrayList arrayList = new ArrayList();
		for (int i = 0; i < length; i++)
		{
			char c = text[i];
			if (c == '\\')
			{
				c = UnescapeChar(text[++i]);
			}
			arrayList.Add((byte)c);
		}
		return arrayList.ToArray(typeof(byte)) as byte[];
	}

	/// <summary>
	/// Casts each character to a byte with no escape handling, keeping only the low eight bits of
	/// each char.
	/// </summary>
	public static byte[] ToByteArrayRaw(string text)
	{
		int length = text.Length;
		ArrayList arrayList = new ArrayList();
		for (int i = 0; i < length; i++)
		{
			char c = text[i];
			arrayList.Add((byte)c);
		}
		return arrayList.ToArray(typeof(byte)) as byte[];
	}

	/// <summary>
	/// Maps n, r, t, b and f to their control characters; any other character, such as '(' or '\',
	/// comes back unchanged, so the backslash is simply dropped.
	/// </summary>
	private static char UnescapeChar(char value)
	{
		if (value > 'f')
		{
			switch (value)
			{
			case 'n':
				return '\n';
			case 'r':
				return '\r';
			case 't':
				return '\t';
			}
		}
		else
		{
			switch (value)
			{
			case 'b':
				return '\b';
			case 'f':
				return '\f';
			}
		}
		return value;
	}
}
