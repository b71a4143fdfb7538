/*
 * Holds one finished PDF as an in-memory stream, together with its file name, outline text metrics
 * and embedded and compressed flags, and writes that content to disk. The object owns the stream:
 * Dispose closes it and clears the reference, and WriteToTempFile disposes the object itself after
 * writing. Each write method rewinds the stream to 0, copies its whole length into one array and
 * writes that array to a file. BuildOutlineMetrics is a separate static helper that fills an
 * OutlineTextMetrics value from a FrameLayout.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;

internal sealed class PdfFileContent : IDisposable
{
	public void Dispose()
	{
		this.Dispose(true);
		GC.SuppressFinalize(this);
	}

	/// <summary>
	/// Keeps the given stream itself rather than a copy, and checks no argument for null.
	/// </summary>
	public PdfFileContent(string fileName, MemoryStream contentStream, OutlineTextMetrics metrics, bool embedded, bool compressed)
	{
		this.fileName = fileName;
		this.contentStream = contentStream;
		this.metrics = metrics;
		this.embedded = embedded;
		this.compressed = compressed;
	}

	public MemoryStream GetContentStream()
	{
		PdfFileContent content = this;
		return content.contentStream;
	}

	/// <summary>
	/// Reads from the stream's current position to its end, then rewinds to 0 so the next reader
	/// starts at the beginning.
	/// </summary>
	public byte[] GetContentBytes()
	{
		PdfFileContent content = this;
		byte[] result = this.ReadAllBytes(content.GetContentStream());
		content.GetContentStream().Position = 0L;
		return result;
	}

	public string GetFileName()
	{
		PdfFileContent content = this;
		return content.fileName;
	}

	public OutlineTextMetrics GetMetrics()
	{
		PdfFileContent content = this;
		return content.metrics;
	}

	public bool IsEmbedded()
	{
		PdfFileContent content = this;
		return content.embedded;
	}

	public bool IsCompressed()
	{
		PdfFileContent content = this;
		return content.compressed;
	}

	/// <summary>
	/// Uses the stored file name when it is non-empty, otherwise a fresh GUID, and wraps it in a
	/// fixed prefix and suffix from the resources. Only that name is returned, not the combined
	/// path.
	/// </summary>
	public string WriteToDirectory(string directory)
	{
		string text = Guid.NewGuid().ToString();
		if (!string.IsNullOrEmpty(this.fileName))
		{
			text = this.fileName;
		}
		string text2 = ResourceStrings.msu(-1997744724) + text + ResourceStrings.msu(-1997744687);
		using (FileStream fileStream = File.Create(Path.Combine(directory, text2)))
		{
			this.contentStream.Position = 0L;
			byte[] array = new byte[this.contentStream.Length];
			this.contentStream.Read(array, 0, array.Length);
			fileStream.Write(array, 0, array.Length);
			fileStream.Flush();
			fileStream.Close();
		}
		return text2;
	}

	public void SaveAs(string path)
	{
		byte[] array;
		using (FileStream fileStream = File.Create(path))
		{
			this.contentStream.Position = 0L;
			array = new byte[this.contentStream.Length];
			this.contentStream.Read(array, 0, array.Length);
			fileStream.Write(array, 0, array.Length);
			fileStream.Flush();
			fileStream.Close();
		}
	}

	/// <summary>
	/// A null or empty directory falls back to the system temp path, and the name always comes from
	/// a new GUID, ignoring the stored file name.
	/// </summary>
	public string WriteToTempFile(string directory)
	{
		if (string.IsNullOrEmpty(directory))
		{
			directory = Path.GetTempPath();
		}
		string text = Path.Combine(directory, ResourceStrings.msu(-1997744724) + Guid.NewGuid().ToString() + ResourceStrings.msu(-1997744687));
		using (FileStream fileStream = File.OpenWrite(text))
		{
			this.contentStream.Position = 0L;
			byte[] array = new byte[this.contentStream.Length];
			this.contentStream.Read(array, 0, array.Length);
			fileStream.Write(array, 0, array.Length);
			fileStream.Flush();
			fileStream.Close();
		}
		// Disposing here releases the stream once its content is on disk, so the object cannot be
		// read or written again. The full path is returned, unlike in WriteToDirectory.
		this.Dispose(true);
		return text;
	}

	/// <summary>
	/// Copies the stream in 16 KB chunks until Read returns 0, so the stream's length need not be
	/// known in advance.
	/// </summary>
	private byte[] ReadAllBytes(Stream input)
	{
		byte[] buffer = new byte[16384];
		byte[] result;
		using (MemoryStream memoryStream = new MemoryStream())
		{
			for (;;)
			{
				int num = input.Read(buffer, 0, buffer.Length);
				int num2 = num;
				if (num2 <= 0)
				{
					break;
				}
				memoryStream.Write(buffer, 0, num2);
			}
			result = memoryStream.ToArray();
		}
		return result;
	}

	private void Dispose(bool disposing)
	{
		if (disposing)
		{
			if (this.contentStream != null)
			{
				try
				{
					// Any error from Close is ignored, and clearing the field afterwards makes a
					// second Dispose do nothing.
					this.contentStream.Close();
				}
				catch
				{
				}
				this.contentStream = null;
			}
		}
	}

	public static OutlineTextMetrics BuildOutlineMetrics(FrameLayout frame)
	{
		OutlineTextMetrics result = default(OutlineTextMetrics);
		TextMetricsInfo textMetrics = default(TextMetricsInfo);
		textMetrics.tmHeight = frame.err.goq;
		textMetrics.tmAscent = frame.err.gor;
		textMetrics.tmDescent = frame.err.gos;
		textMetrics.tmpublicLeading = frame.err.got;
		textMetrics.tmExternalLeading = frame.err.gou;
		textMetrics.tmAveCharWidth = frame.err.gov;
		textMetrics.tmMaxCharWidth = frame.err.gow;
		textMetrics.tmWeight = frame.err.gox;
		textMetrics.tmOverhang = frame.err.goy;
		textMetrics.tmDigitizedAspectX = frame.err.goz;
		textMetrics.tmDigitizedAspectY = frame.err.gpa;
		// The byte-sized character fields are capped: a value above 255, such as 300, becomes 255,
		// while 65 passes through as 65.
		textMetrics.tmFirstChar = ((frame.err.gpb > 255) ? byte.MaxValue : ((byte)frame.err.gpb));
		textMetrics.tmLastChar = ((frame.err.gpc > 255) ? byte.MaxValue : ((byte)frame.err.gpc));
		textMetrics.tmDefaultChar = ((frame.err.gpd > 255) ? byte.MaxValue : ((byte)frame.err.gpd));
		textMetrics.tmBreakChar = ((frame.err.gpe > 255) ? byte.MaxValue : ((byte)frame.err.gpe));
		textMetrics.tmItalic = frame.err.gpf;
		textMetrics.tmUnderlined = frame.err.gpg;
		textMetrics.tmStruckOut = frame.err.gph;
		textMetrics.tmPitchAndFamily = frame.err.gpi;
		textMetrics.tmCharSet = frame.err.gpj;
		result.otmTextMetrics = textMetrics;
		result.otmSize = frame.Flags;
		result.otmFiller = frame.Mode;
		result.otmPanoseNumber = frame.Brush;
		result.otmfsSelection = frame.Rows;
		result.otmfsType = frame.Columns;
		result.otmsCharSlopeRise = frame.X;
		result.otmsCharSlopeRun = frame.Y;
		result.otmItalicAngle = frame.Z;
		result.otmEMSquare = frame.Span;
		result.otmAscent = frame.ClipLeft;
		result.otmDescent = frame.ClipRight;
		result.otmLineGap = frame.ClipTop;
		result.otmsCapEmHeight = frame.ClipBottom;
		result.otmsXHeight = frame.Capacity;
		result.otmrcFontBox = frame.Layout;
		result.otmMacAscent = frame.Width;
		result.otmMacDescent = frame.Height;
		result.otmMacLineGap = frame.Stride;
		result.otmusMinimumPPEM = frame.Pitch;
		result.otmptSubscriptSize = frame.HeaderA;
		result.otmptSubscriptOffset = frame.HeaderB;
		result.otmptSuperscriptSize = frame.HeaderC;
		result.otmptSuperscriptOffset = frame.HeaderD;
		result.otmsStrikeoutSize = frame.Tally;
		result.otmsStrikeoutPosition = frame.Shift;
		result.otmsUnderscoreSize = frame.Bias;
		result.otmsUnderscorePosition = frame.Scale;
		result.otmpFamilyName = frame.OriginX;
		result.otmpFaceName = frame.OriginY;
		result.otmpStyleName = frame.ExtentX;
		result.otmpFullName = frame.ExtentY;
		return result;
	}

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private MemoryStream contentStream;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private string fileName;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private OutlineTextMetrics metrics;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private bool embedded;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private bool compressed;
}
