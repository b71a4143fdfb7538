/*
 * Gathers and normalizes conversion settings, then serves them to native code as text or as
 * unmanaged memory blocks. The constructor clamps numeric inputs, replaces null arguments with
 * empty values, and works out whether the input is a local file, a remote address or inline HTML.
 * The getters never return null strings, and the text builders join entries with
 * Environment.NewLine. The marshal methods allocate with AllocHGlobal and do not free that memory,
 * so each caller owns the returned block and has to release it with FreeHGlobal.
 */
using System;
using System.Collections.Specialized;
using System.Runtime.InteropServices;
using System.Security;
using System.Text;
using System.Web;

internal sealed class ConversionOptions
{
	public static int ObjectCount;

	private string title;

	private string baseUrl;

	private string htmlContent;

	private string localFilePath;

	private string referrerUrl;

	private string extraParameter;

	private string headerHtml;

	private string footerHtml;

	private string comment;

	private string password;

	private string author;

	private string subject;

	private string keywords;

	private string encodedQuery;

	private ImageFormat2 outputFormat;

	private NameValueCollection headers;

	private NameValueCollection cookies;

	private ConnectionSettings connectionSettings;

	private FieldOptions fieldOptions;

	private DeviceOptions headerOptions;

	private DeviceOptions footerOptions;

	private float scaleX;

	private bool enableLogging;

	private bool showOverlay;

	private bool allowResize;

	private bool useVsync;

	private bool borderless;

	private bool fullscreen;

	private bool resizable;

	private bool drawGrid;

	private bool snapToGrid;

	private bool transparent;

	private int frameHeight;

	private int offsetY;

	private int stride;

	private int depth;

	private int channels;

	private int quality;

	private int retryCount;

	private bool isLocked;

	private bool isVisible;

	private int maxWidth;

	private int maxHeight;

	private int dpi;

	private int colorDepth;

	private int zOrder;

	private int priority;

	private bool javascriptEnabled = true;

	private float scaleY = 0.1f;

	private float opacity = 1f;

	private bool enableCache = true;

	private bool minimized = true;

	private bool maximized = true;

	private bool invertAxis = true;

	/// <summary>
	/// Default values here are replaced whenever the constructor assigns the matching field.
	/// </summary>
	private int frameWidth = 1024;

	private int offsetX = 32767;

	private uint timeout = 180000u;

	private int minWidth = 595;

	private int minHeight = 842;

	public ConversionOptions(string url, string html, string htmlBaseUrl, string referrer, string extra, uint timeoutValue, int retryValue, string passwordValue, ImageFormat2 format, int width, int height, bool transparentValue, bool minimizedValue, bool drawGridValue, FieldOptions fields, DeviceOptions header, DeviceOptions footer, NameValuePair headerFooter, ConnectionSettings connection, NameValueCollection headerValues, NameValueCollection cookieValues, bool javascript, string titleValue, bool cache, float scale, int offset, string authorValue, string subjectValue, string keywordsValue, bool resize, bool logging, NameValueCollection query, bool overlay, bool vsync, int offsetYValue, int minWidthValue, int minHeightValue, int maxWidthValue = 0, int maxHeightValue = 0, int dpiValue = 0, int colorDepthValue = 0, int zOrderValue = 0, int priorityValue = 0)
	{
		javascriptEnabled = javascript;
		title = titleValue;
		author = authorValue;
		subject = subjectValue;
		keywords = keywordsValue;
		encodedQuery = string.Empty;
		// Builds a URL-encoded query string, for example {a: "x y", b: "1"} becomes "a=x+y&b=1".
		// An empty or null collection leaves it empty.
		if (query != null && query.Count > 0)
		{
			foreach (string key2 in query.Keys)
			{
				if (encodedQuery != string.Empty)
				{
					encodedQuery += "&";
				}
				encodedQuery = encodedQuery + HttpUtility.UrlEncode(key2) + "=" + HttpUtility.UrlEncode(query.Get(key2));
			}
		}
		// Clamps scale into the range 0 to 1, so 1.5 is stored as 1 and -0.2 as 0.
		if (scale < 0f)
		{
			scaleY = 0f;
		}
		else if (scale > 1f)
		{
			scaleY = 1f;
		}
		else
		{
			scaleY = scale;
		}
		// Only values strictly between 0 and 32767 are kept. For example, 500 stays 500, while 0
		// or 40000 becomes 32767.
		if (offset <= 0)
		{
			offsetX = 32767;
		}
		else if (offset >= 32767)
		{
			offsetX = 32767;
		}
		else
		{
			offsetX = offset;
		}
		fieldOptions = ((fields == null) ? new FieldOptions() : fields);
		headerOptions = ((header == null) ? new DeviceOptions() : header);
		footerOptions = ((footer == null) ? new DeviceOptions() : footer);
		referrerUrl = ((referrer == null) ? string.Empty : referrer);
		baseUrl = ((url == null) ? string.Empty : url);
		// A null or relative url makes the Uri constructor throw, and the empty catch then leaves
		// localFilePath null. GetLocalFilePath turns that into an empty string.
		try
		{
			Uri uri = new Uri(url);
			if (uri.IsFile)
			{
				if (url.StartsWith("file://localhost", StringComparison.InvariantCultureIgnoreCase))
				{
					localFilePath = url.Substring(16);
				}
				else if (url.StartsWith("file://127.0.0.1", StringComparison.InvariantCultureIgnoreCase))
				{
					localFilePath = url.Substring(16);
				}
				else if (url.StartsWith("file://"))
				{
					localFilePath = url;
				}
				else
				{
					// A plain path such as C:\a b.html yields the absolute path C:/a%20b.html, and
					// unescaping turns it back into C:/a b.html.
					localFilePath = Uri.UnescapeDataString(uri.AbsolutePath);
				}
				// A file input is read from disk, so it keeps no base address.
				baseUrl = string.Empty;
			}
			else
			{
				localFilePath = string.Empty;
			}
		}
		catch
		{
		}
		if (html == null)
		{
			htmlContent = string.Empty;
		}
		else if (html.Length == 0)
		{
			// An empty but non-null html string is stored as a marker value and forces the retry
			// count to 0 further down.
			htmlContent = "~0";
			retryValue = -1;
		}
		else
		{
			htmlContent = html;
		}
		// With inline HTML, the explicit HTML base address replaces any address derived from url
		// above.
		if (htmlContent != string.Empty)
		{
			baseUrl = ((htmlBaseUrl == null) ? string.Empty : htmlBaseUrl);
			if (!string.IsNullOrEmpty(baseUrl))
			{
				try
				{
					Uri uri2 = new Uri(baseUrl);
					if (uri2.IsFile)
					{
						baseUrl = uri2.AbsoluteUri;
					}
				}
				catch
				{
				}
			}
			if (!string.IsNullOrEmpty(referrerUrl))
			{
				try
				{
					Uri uri3 = new Uri(referrerUrl);
					if (uri3.IsFile)
					{
						referrerUrl = Uri.UnescapeDataString(uri3.AbsoluteUri);
					}
				}
				catch
				{
				}
			}
		}
		extraParameter = extra;
		password = ((passwordValue == null) ? string.Empty : passwordValue);
		outputFormat = format;
		timeout = timeoutValue;
		retryCount = retryValue;
		// A retry count of 0 means the default of 500, and negative values become 0.
		if (retryCount == 0)
		{
			retryCount = 500;
		}
		else if (retryCount < 0)
		{
			retryCount = 0;
		}
		frameWidth = width;
		frameHeight = height;
		// Height is kept at least 1, so 0 or a negative value becomes 1.
		if (frameHeight <= 0)
		{
			frameHeight = 1;
		}
		offsetY = offsetYValue;
		transparent = transparentValue;
		// In transparent mode the stride and depth slots take the frame width and height, and
		// channels and quality are reset to 0.
		if (transparentValue)
		{
			stride = width;
			depth = height;
			channels = 0;
			quality = 0;
		}
		minimized = minimizedValue;
		drawGrid = drawGridValue;
		enableCache = cache;
		enableLogging = logging;
		showOverlay = overlay;
		useVsync = vsync;
		allowResize = resize;
		// The pair's key becomes the header HTML and its value the footer HTML.
		if (headerFooter == null)
		{
			headerHtml = string.Empty;
			footerHtml = string.Empty;
		}
		else
		{
			headerHtml = headerFooter.GetKey();
			footerHtml = headerFooter.GetValue();
		}
		comment = string.Empty;
		// Null collections and settings objects are replaced with empty instances, so the later
		// getters can enumerate them without null checks.
		connectionSettings = ((connection == null) ? new ConnectionSettings() : connection);
		headers = ((headerValues == null) ? new NameValueCollection() : headerValues);
		cookies = ((cookieValues == null) ? new NameValueCollection() : cookieValues);
		minWidth = minWidthValue;
		minHeight = minHeightValue;
		maxWidth = maxWidthValue;
		maxHeight = maxHeightValue;
		dpi = dpiValue;
		colorDepth = colorDepthValue;
		zOrder = zOrderValue;
		priority = priorityValue;
	}

	public string GetTitle()
	{
		return title;
	}

	/// <summary>
	/// Adds 60000 to the stored timeout, so the default 180000 becomes 240000.
	/// </summary>
	public uint GetExtendedTimeout()
	{
		return timeout + 60000;
	}

	public bool IsJavascriptEnabled()
	{
		return javascriptEnabled;
	}

	[SecuritySafeCritical]
	public IntPtr MarshalToNative(int id, out int size)
	{
		RecordKey key = default(RecordKey);
		size = Marshal.SizeOf(key);
		key.Id = id;
		IntPtr intPtr = Marshal.AllocHGlobal(size);
		Marshal.StructureToPtr(key, intPtr, fDeleteOld: false);
		return intPtr;
	}

	[SecuritySafeCritical]
	public IntPtr MarshalStringToNative(string value, out int size)
	{
		// Copies the UTF-8 bytes with no terminating zero byte, so the receiver has to rely on
		// size. A null value is sent as zero bytes.
		size = 0;
		string s = value ?? string.Empty;
		string text = s;
		byte[] bytes = Encoding.UTF8.GetBytes(text);
		size = bytes.Length;
		IntPtr intPtr = Marshal.AllocHGlobal(size);
		Marshal.Copy(bytes, 0, intPtr, size);
		return intPtr;
	}

	[SecuritySafeCritical]
	public IntPtr MarshalSettingsToNative(out int size)
	{
		size = 0;
		IntPtr intPtr = IntPtr.Zero;
		try
		{
			DisplayOptions options = default(DisplayOptions);
			options.ScaleX = scaleX;
			options.ScaleY = scaleY;
			options.Opacity = opacity;
			options.FrameWidth = frameWidth;
			options.FrameHeight = frameHeight;
			options.OffsetX = offsetX;
			options.OffsetY = offsetY;
			options.Stride = stride;
			options.Depth = depth;
			options.Channels = channels;
			options.Quality = quality;
			options.Timeout = (int)timeout;
			options.RetryCount = retryCount;
			options.EnableCache = enableCache;
			options.EnableLogging = enableLogging;
			options.ShowOverlay = showOverlay;
			options.AllowResize = allowResize;
			options.UseVsync = useVsync;
			options.Fullscreen = fullscreen;
			options.Transparent = transparent;
			options.Borderless = borderless;
			options.Resizable = resizable;
			options.Minimized = minimized;
			options.Maximized = maximized;
			options.DrawGrid = drawGrid;
			options.SnapToGrid = snapToGrid;
			options.InvertAxis = invertAxis;
			// The JavaScript flag is carried in the IsDirty slot of the native structure.
			options.IsDirty = javascriptEnabled;
			options.IsLocked = isLocked;
			options.IsVisible = isVisible;
			options.MinWidth = minWidth;
			options.MinHeight = minHeight;
			options.MaxWidth = maxWidth;
			options.MaxHeight = maxHeight;
			options.Dpi = dpi;
			options.ColorDepth = colorDepth;
			options.ZOrder = zOrder;
			options.Priority = priority;
			size = Marshal.SizeOf(options);
			intPtr = Marshal.AllocHGlobal(size);
			Marshal.StructureToPtr(options, intPtr, fDeleteOld: false);
		}
		catch
		{
			if (intPtr != IntPtr.Zero)
			{
				Marshal.FreeHGlobal(intPtr);
				intPtr = IntPtr.Zero;
			}
		}
		return intPtr;
	}

	[SecuritySafeCritical]
	public static OriginPair ReadNativeStruct(IntPtr pointer)
	{
		Marshal.SizeOf(typeof(OriginPair));
		IntPtr ptr = pointer;
		return (OriginPair)Marshal.PtrToStructure(ptr, typeof(OriginPair));
	}

	[SecuritySafeCritical]
	public static ColorTriple ReadNativeResult(IntPtr pointer)
	{
		Marshal.SizeOf(typeof(ColorTriple));
		IntPtr ptr = pointer;
		return (ColorTriple)Marshal.PtrToStructure(ptr, typeof(ColorTriple));
	}

	public string GetBaseUrl()
	{
		if (baseUrl != null)
		{
			return baseUrl;
		}
		return string.Empty;
	}

	public string GetHtmlContent()
	{
		if (htmlContent != null)
		{
			return htmlContent;
		}
		return string.Empty;
	}

	public string GetLocalFilePath()
	{
		if (localFilePath != null)
		{
			return localFilePath;
		}
		return string.Empty;
	}

	public string GetReferrerUrl()
	{
		if (referrerUrl != null)
		{
			return referrerUrl;
		}
		return string.Empty;
	}

	public string GetExtraParameter()
	{
		if (extraParameter != null)
		{
			return extraParameter;
		}
		return string.Empty;
	}

	public string GetHeaderHtml()
	{
		if (headerHtml != null)
		{
			return headerHtml;
		}
		return string.Empty;
	}

	public string GetFooterHtml()
	{
		if (footerHtml != null)
		{
			return footerHtml;
		}
		return string.Empty;
	}

	public string GetComment()
	{
		if (comment != null)
		{
			return comment;
		}
		return string.Empty;
	}

	public string GetPassword()
	{
		if (password != null)
		{
			return password;
		}
		return string.Empty;
	}

	/// <summary>
	/// Any format without a case here falls back to "emf".
	/// </summary>
	public string GetOutputFormatName()
	{
		string result = "emf";
		switch (outputFormat)
		{
		case ImageFormat2.EmfFormat:
			result = "emf";
			break;
		case ImageFormat2.SvgFormat:
			result = "svg";
			break;
		case ImageFormat2.PdfFormat:
			result = "pdf";
			break;
		case ImageFormat2.PsFormat:
			result = "ps";
			break;
		case ImageFormat2.InnerTextFormat:
			result = "innerText";
			break;
		case ImageFormat2.HtmlFormat:
			result = "html";
			break;
		case ImageFormat2.JpegFormat:
			result = "jpeg";
			break;
		case ImageFormat2.PngFormat:
			result = "png";
			break;
		case ImageFormat2.TiffFormat:
			result = "tiff";
			break;
		case ImageFormat2.GifFormat:
			result = "gif";
			break;
		case ImageFormat2.BmpFormat:
			result = "bmp";
			break;
		}
		return result;
	}

	/// <summary>
	/// Produces one "name: value" line per header. NameValueCollection.Get joins repeated values
	/// for the same key with commas.
	/// </summary>
	public string GetHeadersText()
	{
		string text = null;
		string text2 = string.Empty;
		if (headers != null)
		{
			foreach (string key in headers.Keys)
			{
				text = key;
				text2 = text2 + text + ": " + headers.Get(text) + Environment.NewLine;
			}
		}
		return text2;
	}

	public string GetCookiesText()
	{
		string text = null;
		string text2 = string.Empty;
		if (cookies != null)
		{
			foreach (string key in cookies.Keys)
			{
				text = key;
				text2 = text2 + text + ": " + cookies.Get(text) + Environment.NewLine;
			}
		}
		return text2;
	}

	/// <summary>
	/// Emits five lines (mode number, host, port, user name, password) only when a host is set, and
	/// otherwise an empty string.
	/// </summary>
	public string GetFooterInfoText()
	{
		string text = string.Empty;
		if (connectionSettings != null && connectionSettings.Host != null && !string.IsNullOrEmpty(connectionSettings.Host))
		{
			text = string.Format("{0}" + Environment.NewLine, (int)connectionSettings.Mode);
			text = text + connectionSettings.Host + Environment.NewLine;
			text += string.Format("{0}" + Environment.NewLine, connectionSettings.Port);
			text = text + connectionSettings.UserName + Environment.NewLine;
			text = text + connectionSettings.Password + Environment.NewLine;
		}
		return text;
	}

	/// <summary>
	/// Reports fieldOptions.MaxCount, or -1 if reading it throws.
	/// </summary>
	public int GetResolution()
	{
		try
		{
			return fieldOptions.MaxCount;
		}
		catch
		{
			return -1;
		}
	}

	/// <summary>
	/// The separator is returned only while the field options are enabled.
	/// </summary>
	public string GetCustomCss()
	{
		try
		{
			if (fieldOptions.IsEnabled)
			{
				return fieldOptions.Separator;
			}
			return string.Empty;
		}
		catch
		{
			return string.Empty;
		}
	}

	/// <summary>
	/// fieldOptions is never null after the constructor, so only its Values list needs a null
	/// check.
	/// </summary>
	public string GetPrintMessages()
	{
		string text = string.Empty;
		if (fieldOptions.Values != null)
		{
			foreach (string item in fieldOptions.Values)
			{
				text = text + item + Environment.NewLine;
			}
		}
		return text;
	}

	public string GetHeaderMessageText()
	{
		string text = string.Empty;
		if (headerOptions.Messages != null)
		{
			foreach (string item in headerOptions.Messages)
			{
				text = text + item + Environment.NewLine;
			}
		}
		return text;
	}

	public string GetFooterMessageText()
	{
		string text = string.Empty;
		if (footerOptions.Messages != null)
		{
			foreach (string item in footerOptions.Messages)
			{
				text = text + item + Environment.NewLine;
			}
		}
		return text;
	}

	public string GetAuthor()
	{
		if (author != null)
		{
			return author;
		}
		return string.Empty;
	}

	public string GetSubject()
	{
		if (subject != null)
		{
			return subject;
		}
		return string.Empty;
	}

	public string GetKeywords()
	{
		if (keywords != null)
		{
			return keywords;
		}
		return string.Empty;
	}

	public string GetEncodedQuery()
	{
		if (encodedQuery != null)
		{
			return encodedQuery;
		}
		return string.Empty;
	}
}
