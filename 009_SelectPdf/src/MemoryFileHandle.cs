/*
 * Wraps an in-memory image stream together with a file name, decoding info and two flags, and
 * writes the bytes to disk in several ways. It owns the stream: Dispose and SaveToTempPath close
 * it and set it to null, so the stream is gone for every later call. The static
 * BuildOutlineMetrics copies a header's fields into outline metrics.
 */
using System;
using System.IO;
internal sealed class MemoryFileHandle : IDisposable
{
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private MemoryStream stream;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private string fileName;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private FontFamily2 metadata;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private bool persistent;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private bool deletesOnClose;

	/// <summary>
	/// hasAlpha is what IsPersistent returns and isGrayScale is what DeletesOnClose returns.
	/// Nothing in this class acts on either flag.
	/// </summary>
	public MemoryFileHandle(string imageTempFileName, MemoryStream imageStream, FontFamily2 imageDecodingInfo, bool hasAlpha, bool isGrayScale)
	{
		this.fileName = imageTempFileName;
		this.stream = imageStream;
		this.metadata = imageDecodingInfo;
		this.persistent = hasAlpha;
		this.deletesOnClose = isGrayScale;
	}

	private void DumpStream(MemoryStream a)
	{
		if (a == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75734172));
		}
		string path = Guid.NewGuid().ToString();
		if (!string.IsNullOrEmpty(this.fileName))
		{
			path = this.fileName;
		}
		using (FileStream fileStream = File.Create(path + StringResolver.Decode(-75734157)))
		{
			a.Position = 0L;
			byte[] array = new byte[a.Length];
			a.Read(array, 0, array.Length);
			fileStream.Write(array, 0, array.Length);
		}
	}

	/// <summary>
	/// Dispose
	/// </summary>
	public void Dispose()
	{
		Dispose(true);
		GC.SuppressFinalize(this);
	}
	/// <summary>
	/// Gets the <see cref="T:System.IO.MemoryStream" />.
	/// </summary>
	public MemoryStream GetBuffer()
	{
		return this.stream;
	}
	/// <summary>
	/// Gets the content of the stream as a byte array.
	/// </summary>
	public byte[] ToByteArray()
	{
		// ReadAll reads from the current position to the end, so the position is set to 0 first to
		// take the whole content. It is reset afterwards so that the next reader starts at the
		// beginning. This must be called before the stream is disposed.
		this.GetBuffer().Position = 0L;
		byte[] result = this.ReadAll(this.GetBuffer());
		this.GetBuffer().Position = 0L;
		return result;
	}
	/// <summary>
	/// Gets image temporary file name.
	/// </summary>
	public string GetFileName()
	{
		return this.fileName;
	}
	public FontFamily2 GetMetadata()
	{
		return this.metadata;
	}
	public bool IsPersistent()
	{
		return this.persistent;
	}
	public bool DeletesOnClose()
	{
		return this.deletesOnClose;
	}
	/// <summary>
	/// Writes the stream to the specified directory.
	/// </summary>
	/// <param name="directory">The directory where the stream should be dumped.</param>
	/// <returns>The name of the newly created file containing the stream.</returns>
	public string SaveToFolder(string directory)
	{
		// The stored name is used when it is non-empty; otherwise a new GUID is used. The returned
		// name is relative to the directory and is not the full path.
		string text = Guid.NewGuid().ToString();
		if (!string.IsNullOrEmpty(this.fileName))
		{
			text = fileName;
		}
		string text2 = StringResolver.Decode(-75734258) + text + StringResolver.Decode(-75734157);
		FileStream fileStream = File.Create(Path.Combine(directory, text2));
		try
		{
			// The position is rewound so that the whole buffer is written whatever was read
			// before.
			stream.Position = 0L;
			byte[] array = new byte[stream.Length];
			stream.Read(array, 0, array.Length);
			fileStream.Write(array, 0, array.Length);
			fileStream.Flush();
			fileStream.Close();
		}
		finally
		{
			if (fileStream != null)
			{
				((IDisposable)fileStream).Dispose();
			}
		}
		return text2;
	}

	public void SaveToPath(string a)
	{
		using (FileStream fileStream = File.Create(a))
		{
			stream.Position = 0L;
			byte[] array = new byte[stream.Length];
			stream.Read(array, 0, array.Length);
			fileStream.Write(array, 0, array.Length);
			fileStream.Flush();
			fileStream.Close();
		}
	}
	public string SaveToTempPath(string a)
	{
		if (string.IsNullOrEmpty(a))
		{
			// A null or empty directory falls back to the system temp folder. The file name is
			// always a new GUID, and the stored name is ignored.
			a = Path.GetTempPath();
		}
		string path = Path.Combine(a, StringResolver.Decode(-75734258) + Guid.NewGuid().ToString() + StringResolver.Decode(-75734157));
		string text = path;
		using (FileStream fileStream = File.OpenWrite(text))
		{
			stream.Position = 0L;
			byte[] array = new byte[stream.Length];
			stream.Read(array, 0, array.Length);
			fileStream.Write(array, 0, array.Length);
			fileStream.Flush();
			fileStream.Close();
		}
		// After saving, the stream is closed and set to null, so this handle cannot save or read
		// again. The full path is returned.
		Dispose(true);
		return text;
	}
	/// <summary>
	/// Reads the data from a stream until the end is reached.
	/// </summary>
	private byte[] ReadAll(Stream a)
	{
		// The stream is copied in 16 KB chunks until Read returns 0.
		byte[] array = new byte[16384];
		MemoryStream memoryStream = new MemoryStream();
		try
		{
			int num;
			while ((num = a.Read(array, 0, array.Length)) > 0)
			{
				memoryStream.Write(array, 0, num);
			}
			return memoryStream.ToArray();
		}
		finally
		{
			((IDisposable)memoryStream).Dispose();
		}
	}
	/// <summary>
	/// Called for dispose pattern implementation.
	/// </summary>
	/// <param name="disposing">Indicates whether the method is called by Dispose.</param>
	protected void Dispose(bool disposing)
	{
		// Calling this again does nothing once the stream is null. Errors from closing the stream
		// are swallowed, and a false argument does nothing.
		if (!disposing || stream == null)
		{
			return;
		}
		try
		{
			stream.Close();
		}
		catch
		{
		}
		stream = null;
	}
	public static FontFamily2 BuildOutlineMetrics(FileHeader ntm)
	{
		FontFamily2 result = default(FontFamily2);
		TextMetric metric = default(TextMetric);
		// The text metric fields are copied from the header's Owner one by one.
		metric.tmHeight = ntm.Owner.tmHeight;
		metric.tmAscent = ntm.Owner.tmAscent;
		metric.tmDescent = ntm.Owner.tmDescent;
		metric.tmpublicLeading = ntm.Owner.tmInternalLeading;
		metric.tmExternalLeading = ntm.Owner.tmExternalLeading;
		metric.tmAveCharWidth = ntm.Owner.tmAveCharWidth;
		metric.tmMaxCharWidth = ntm.Owner.tmMaxCharWidth;
		metric.tmWeight = ntm.Owner.tmWeight;
		metric.tmOverhang = ntm.Owner.tmOverhang;
		metric.tmDigitizedAspectX = ntm.Owner.tmDigitizedAspectX;
		metric.tmDigitizedAspectY = ntm.Owner.tmDigitizedAspectY;
		// The character fields must fit in a byte, so any value above 255 becomes 255. For
		// example, 300 becomes 255 and 65 stays 65.
		metric.tmFirstChar = (byte)((ntm.Owner.tmFirstChar <= 255) ? ntm.Owner.tmFirstChar : 255);
		metric.tmLastChar = ((ntm.Owner.tmLastChar <= 255) ? ((byte)ntm.Owner.tmLastChar) : ((byte)255));
		metric.tmDefaultChar = ((ntm.Owner.tmDefaultChar <= 255) ? ((byte)ntm.Owner.tmDefaultChar) : ((byte)255));
		metric.tmBreakChar = ((ntm.Owner.tmBreakChar <= 255) ? ((byte)ntm.Owner.tmBreakChar) : ((byte)255));
		metric.tmItalic = ntm.Owner.tmItalic;
		metric.tmUnderlined = ntm.Owner.tmUnderlined;
		metric.tmStruckOut = ntm.Owner.tmStruckOut;
		metric.tmPitchAndFamily = ntm.Owner.tmPitchAndFamily;
		metric.tmCharSet = ntm.Owner.tmCharSet;
		result.otmTextMetrics = metric;
		// The remaining header fields are copied one-to-one into the outline fields in the order
		// listed.
		result.otmSize = ntm.Size;
		result.otmFiller = ntm.Kind;
		result.otmPanoseNumber = ntm.Handle;
		result.otmfsSelection = ntm.Style;
		result.otmfsType = ntm.ExStyle;
		result.otmsCharSlopeRise = ntm.X;
		result.otmsCharSlopeRun = ntm.Y;
		result.otmItalicAngle = ntm.Width;
		result.otmEMSquare = ntm.Attributes;
		result.otmAscent = ntm.Left;
		result.otmDescent = ntm.Top;
		result.otmLineGap = ntm.Mask;
		result.otmsCapEmHeight = ntm.Color;
		result.otmsXHeight = ntm.Reserved;
		result.otmrcFontBox = ntm.Icon;
		result.otmMacAscent = ntm.Count;
		result.otmMacDescent = ntm.Depth;
		result.otmMacLineGap = ntm.Rank;
		result.otmusMinimumPPEM = ntm.Level;
		result.otmptSubscriptSize = ntm.Brush;
		result.otmptSubscriptOffset = ntm.Pen;
		result.otmptSuperscriptSize = ntm.Font;
		result.otmptSuperscriptOffset = ntm.Cursor;
		result.otmsStrikeoutSize = ntm.Hint;
		result.otmsStrikeoutPosition = ntm.Priority;
		result.otmsUnderscoreSize = ntm.Margin;
		result.otmsUnderscorePosition = ntm.Border;
		result.otmpFamilyName = ntm.Data;
		result.otmpFaceName = ntm.Extra;
		result.otmpStyleName = ntm.Context;
		result.otmpFullName = ntm.Token;
		return result;
	}
}
