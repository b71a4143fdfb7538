/*
 * Renders a web address or an HTML string into PDF bytes or an Image. For HTML, RenderFileBytes
 * and RenderFileImage write the text to a temporary file, optionally inserting a base address, and
 * hand that file to RenderUrlBytes or RenderUrlImage with file access allowed. The URL methods
 * check the file-address rule, resolve the browser executable path, run the job on a dedicated
 * thread through a context object, join it, and turn the context's error fields into exceptions.
 * TryRenderBytes and TryRenderImage wrap RenderAsync with a GUID working folder and ref-based
 * error reporting. A process-wide named semaphore can cap concurrent renders, and PostFormContext
 * rewrites intercepted requests.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Net.Http;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using System.Threading.Tasks;
using System.Web;
using Microsoft.Extensions.Logging;

internal sealed partial class WebPageRenderer
{
	/// <summary>
	/// Base folder for temporary HTML files and working folders. When it is empty,
	/// CreateWorkingDirectory and the stem branch of RenderFileBytes assign the system temp path to
	/// it, and that value remains for later calls.
	/// </summary>
	private string cacheDirectory;

	/// <summary>
	/// Filled lazily by ResolveExecutablePath, which does nothing once this is non-empty. On
	/// Windows, RenderUrlBytes and RenderUrlImage overwrite it with the path combined with a file
	/// name.
	/// </summary>
	private string executablePath;

	private int timeoutSeconds;

	/// <summary>
	/// When true, RenderUrlBytes, RenderUrlImage and PostFormContext refuse file addresses unless
	/// the caller explicitly allows them.
	/// </summary>
	private bool restrictFileUris;

	private int retryCount;

	private bool isSilent;

	private bool keepTemporaryFiles;

	private bool enableLogging;

	private ByteFlag options;

	private SizeF viewportSize;

	private Size outputSize;

	private string fileStem;

	/// <summary>
	/// Read by TryRenderBytes and TryRenderImage after RenderAsync completes; TryRenderImage treats
	/// null as a failure.
	/// </summary>
	private byte[] renderedBytes;

	/// <summary>
	/// Encodes the HTML written to the temporary file. It must be set before RenderFileBytes or
	/// RenderFileImage is called, because GetBytes is invoked on it without a null check.
	/// </summary>
	private Encoding textEncoding;

	/// <summary>
	/// Assigned by RenderUrlBytes or RenderUrlImage just before the worker thread starts, so it
	/// reflects the most recent call on this instance.
	/// </summary>
	private string outputKind;

	private Dictionary<string, string> requestHeaders;

	private Dictionary<string, string> cookies;

	private Dictionary<string, string> formData;

	private string userAgent;

	private readonly ILoggerFactory loggerFactory;

	private readonly ILogger logger;

	/// <summary>
	/// Assigned only in the constructor and never changed afterwards.
	/// </summary>
	private readonly bool isShared;

	/// <summary>
	/// Set when ResolveExecutablePath falls back to its default path. SetExecutablePath clears it,
	/// so callers must read it before changing the path.
	/// </summary>
	private bool executableNotFound;

	private string proxyAddress;

	private string profileName;

	private string templateName;

	private string baseUrl;

	private bool javaScriptEnabled;

	private string mimeType;

	private bool ignoreSslErrors;

	private bool autoClose;

	private string contentType;

	private int errorCode;

	private string referrer;

	private string userName;

	private string password;

	private string domain;

	private bool hasImage;

	/// <summary>
	/// Per-job GUID folder. CreateWorkingDirectory creates it and DeleteWorkingDirectory removes
	/// it.
	/// </summary>
	private string workingDirectory = string.Empty;

	private string fileName = string.Empty;

	private string outputFormat = string.Empty;

	private bool deleteOnExit = true;

	/// <summary>
	/// Parent folders tried during executable resolution. AddUniqueParentDirectory adds to it, and
	/// BuildNotFoundMessage lists them in the error text.
	/// </summary>
	private readonly List<string> searchedDirectories = new List<string>();

	private int maxConcurrency = 5;

	private int connectTimeoutMs = 5000;

	/// <summary>
	/// Target minimum for thread-pool worker threads. EnsureMinThreads does nothing when this is
	/// zero or negative.
	/// </summary>
	private int minThreads = 1000;

	private bool enableScaling = true;

	private int maxRetry = 50;

	private string[] allowedHosts = new string[0];

	private int pageLimit = 20;

	private int maxLength = 200;

	private string[] excludedPatterns = new string[0];

	private string[] includedPatterns = new string[0];

	private string[] scriptUrls = new string[0];

	private int quality = 20;

	private bool waitForIdle = true;

	/// <summary>
	/// Returned through RenderUrlBytes' out parameter. That method replaces it with null when
	/// waitForIdle is false.
	/// </summary>
	private LayoutDocument layoutDocument = new LayoutDocument();

	private CertificateOptions browserOptions = new CertificateOptions();

	private bool allowCache = true;

	/// <summary>
	/// Returned by reference from GetPageIndices, so callers can change the list held by this
	/// instance.
	/// </summary>
	private List<int> pageIndices = new List<int>();

	/// <summary>
	/// Accumulates parse errors, page messages and console output through the event handlers.
	/// RenderUrlBytes returns it as its message.
	/// </summary>
	private string statusMessage = string.Empty;

	/// <summary>
	/// Deferred directory-deletion tasks. WaitForCleanup waits for them and then empties the list.
	/// </summary>
	private List<Task> cleanupTasks = new List<Task>();

	public WebPageRenderer(ILoggerFactory loggerFactory = null, bool isShared = false)
	{
		// A missing factory is replaced with a new LoggerFactory, so logger is never null for the
		// later LogTrace and LogError calls.
		ILoggerFactory factory = loggerFactory;
		if (loggerFactory == null)
		{
			factory = new LoggerFactory();
		}
		this.loggerFactory = factory;
		logger = this.loggerFactory.CreateLogger<WebPageRenderer>();
		this.isShared = isShared;
	}

	/// <summary>
	/// Public, static and writable, so an assignment here changes the value for every instance in
	/// the process.
	/// </summary>
	public static string DefaultTempSubfolder = dxb.ajdo(-75727317);

	public static string ResourceNameHint = dxb.ajdo(-75726900);

	/// <summary>
	/// Serializes the read-compare-set of thread-pool minimums, so two instances cannot interleave
	/// between GetMinThreads and SetMinThreads.
	/// </summary>
	private static readonly object threadPoolLock = new object();

	/// <summary>
	/// Created once, when the type is first used, and shared by all instances. It is null if
	/// creation failed or the configured count was not positive.
	/// </summary>
	private static readonly Semaphore renderSemaphore = CreateSemaphore();

	/// <summary>
	/// Only ever raises the worker minimum and keeps the completion-port minimum unchanged. For
	/// example, with minThreads 1000 and a current worker minimum of 8, the minimum becomes 1000;
	/// if it is already 2000, nothing changes.
	/// </summary>
	private void EnsureMinThreads()
	{
		int num = GetMinThreads();
		if (num <= 0)
		{
			return;
		}
		lock (threadPoolLock)
		{
			ThreadPool.GetMinThreads(out var workerThreads, out var completionPortThreads);
			if (num > workerThreads)
			{
				ThreadPool.SetMinThreads(num, completionPortThreads);
			}
		}
	}

	/// <summary>
	/// Reads the count from an environment variable. If that is absent or not an integer, the count
	/// is max(4, ProcessorCount / 2): 16 cores give 8 and 4 cores give max(4, 2) = 4. The initial
	/// and maximum counts are equal. Because the semaphore is named, processes opening the same
	/// name share the count. Any exception produces null, which disables limiting.
	/// </summary>
	private static Semaphore CreateSemaphore()
	{
		try
		{
			if (!int.TryParse(Environment.GetEnvironmentVariable(dxb.ajdo(-75726876)), out var result))
			{
				result = Math.Max(4, Environment.ProcessorCount / 2);
			}
			if (result <= 0)
			{
				return null;
			}
			bool createdNew;
			return new Semaphore(result, result, dxb.ajdo(-75726954), out createdNew);
		}
		catch
		{
			return null;
		}
	}

	/// <summary>
	/// Waits at most 120 seconds. Returns false on timeout, on a null semaphore or on an exception.
	/// Pass the result to ReleaseSemaphore, so that a slot is released only if one was actually
	/// taken.
	/// </summary>
	private static bool AcquireSemaphore()
	{
		if (renderSemaphore == null)
		{
			return false;
		}
		try
		{
			return renderSemaphore.WaitOne(TimeSpan.FromSeconds(120.0));
		}
		catch
		{
			return false;
		}
	}

	/// <summary>
	/// Release errors, such as releasing beyond the maximum count, are swallowed.
	/// </summary>
	private static void ReleaseSemaphore(bool acquired)
	{
		if (!acquired || renderSemaphore == null)
		{
			return;
		}
		try
		{
			renderSemaphore.Release();
		}
		catch
		{
		}
	}

	public string GetCacheDirectory()
	{
		return cacheDirectory;
	}

	public void SetCacheDirectory(string value)
	{
		cacheDirectory = value;
	}

	public string GetFileStem()
	{
		return fileStem;
	}

	public void SetFileStem(string value)
	{
		fileStem = value;
	}

	public string GetExecutablePath()
	{
		return executablePath;
	}

	public void SetExecutablePath(string value)
	{
		executablePath = value;
		// A newly supplied path is treated as found, so a stale flag from an earlier fallback
		// cannot select the wrong message.
		executableNotFound = false;
	}

	/// <summary>
	/// When resolution fell back and at least one folder was searched, the message lists the
	/// searched folders; otherwise it names only the given directory.
	/// </summary>
	private string BuildNotFoundMessage(bool notFound, string executableName, string directory)
	{
		if (notFound && searchedDirectories.Count > 0)
		{
			return LongPathHelper.BuildDescriptor(dxb.ajdo(-75727030), executableName, searchedDirectories, dxb.ajdo(-75726991), dxb.ajdo(-75727091));
		}
		return dxb.ajdo(-75727081) + directory + dxb.ajdo(-75727644);
	}

	public int GetTimeoutSeconds()
	{
		return timeoutSeconds;
	}

	public void SetTimeoutSeconds(int value)
	{
		timeoutSeconds = value;
	}

	public bool GetRestrictFileUris()
	{
		return restrictFileUris;
	}

	public void SetRestrictFileUris(bool value)
	{
		restrictFileUris = value;
	}

	public int GetRetryCount()
	{
		return retryCount;
	}

	public void SetRetryCount(int value)
	{
		retryCount = value;
	}

	public bool GetIsSilent()
	{
		return isSilent;
	}

	public void SetIsSilent(bool value)
	{
		isSilent = value;
	}

	public bool GetKeepTemporaryFiles()
	{
		return keepTemporaryFiles;
	}

	public void SetKeepTemporaryFiles(bool value)
	{
		keepTemporaryFiles = value;
	}

	public bool GetEnableLogging()
	{
		return enableLogging;
	}

	public void SetEnableLogging(bool value)
	{
		enableLogging = value;
	}

	public ByteFlag GetOptions()
	{
		return options;
	}

	public void SetOptions(ByteFlag value)
	{
		options = value;
	}

	public string GetFileName()
	{
		return fileName;
	}

	public void SetFileName(string value)
	{
		fileName = value;
	}

	public string GetOutputFormat()
	{
		return outputFormat;
	}

	public void SetOutputFormat(string value)
	{
		outputFormat = value;
	}

	public bool GetDeleteOnExit()
	{
		return deleteOnExit;
	}

	public void SetDeleteOnExit(bool value)
	{
		deleteOnExit = value;
	}

	public Dictionary<string, string> GetRequestHeaders()
	{
		return requestHeaders;
	}

	public void SetRequestHeaders(Dictionary<string, string> value)
	{
		requestHeaders = value;
	}

	public Dictionary<string, string> GetCookies()
	{
		return cookies;
	}

	public void SetCookies(Dictionary<string, string> value)
	{
		cookies = value;
	}

	public Dictionary<string, string> GetFormData()
	{
		return formData;
	}

	public void SetFormData(Dictionary<string, string> value)
	{
		formData = value;
	}

	public SizeF GetViewportSize()
	{
		return viewportSize;
	}

	/// <summary>
	/// If either dimension is zero or negative, both are replaced, so (800, 0) becomes (1, 1).
	/// </summary>
	public void SetViewportSize(SizeF value)
	{
		viewportSize = value;
		if (viewportSize.Width <= 0f || viewportSize.Height <= 0f)
		{
			viewportSize = new SizeF(1f, 1f);
		}
	}

	public Size GetOutputSize()
	{
		return outputSize;
	}

	/// <summary>
	/// Only a zero width is corrected, to 1024. The height and any negative width are stored
	/// unchanged.
	/// </summary>
	public void SetOutputSize(Size value)
	{
		outputSize = value;
		if (outputSize.Width == 0)
		{
			outputSize.Width = 1024;
		}
	}

	public byte[] GetRenderedBytes()
	{
		return renderedBytes;
	}

	public void SetRenderedBytes(byte[] value)
	{
		renderedBytes = value;
	}

	private string GetWorkingDirectory()
	{
		return workingDirectory;
	}

	private void SetWorkingDirectory(string value)
	{
		workingDirectory = value;
	}

	public Encoding GetTextEncoding()
	{
		return textEncoding;
	}

	public void SetTextEncoding(Encoding value)
	{
		textEncoding = value;
	}

	public string GetUserAgent()
	{
		return userAgent;
	}

	public void SetUserAgent(string value)
	{
		userAgent = value;
	}

	public int GetMaxConcurrency()
	{
		return maxConcurrency;
	}

	public void SetMaxConcurrency(int value)
	{
		maxConcurrency = value;
	}

	public int GetConnectTimeoutMs()
	{
		return connectTimeoutMs;
	}

	public void SetConnectTimeoutMs(int value)
	{
		connectTimeoutMs = value;
	}

	public int GetMinThreads()
	{
		return minThreads;
	}

	public void SetMinThreads(int value)
	{
		minThreads = value;
	}

	public bool GetEnableScaling()
	{
		return enableScaling;
	}

	public void SetEnableScaling(bool value)
	{
		enableScaling = value;
	}

	public int GetMaxRetry()
	{
		return maxRetry;
	}

	public void SetMaxRetry(int value)
	{
		maxRetry = value;
	}

	public string[] GetAllowedHosts()
	{
		return allowedHosts;
	}

	public void SetAllowedHosts(string[] value)
	{
		allowedHosts = value;
	}

	public int GetPageLimit()
	{
		return pageLimit;
	}

	public void SetPageLimit(int value)
	{
		pageLimit = value;
	}

	public int GetMaxLength()
	{
		return maxLength;
	}

	public void SetMaxLength(int value)
	{
		maxLength = value;
	}

	public string[] GetExcludedPatterns()
	{
		return excludedPatterns;
	}

	public void SetExcludedPatterns(string[] value)
	{
		excludedPatterns = value;
	}

	public string[] GetIncludedPatterns()
	{
		return includedPatterns;
	}

	public void SetIncludedPatterns(string[] value)
	{
		includedPatterns = value;
	}

	public string[] GetScriptUrls()
	{
		return scriptUrls;
	}

	public void SetScriptUrls(string[] value)
	{
		scriptUrls = value;
	}

	public string GetProxyAddress()
	{
		return proxyAddress;
	}

	public void SetProxyAddress(string value)
	{
		proxyAddress = value;
	}

	public string GetProfileName()
	{
		return profileName;
	}

	public void SetProfileName(string value)
	{
		profileName = value;
	}

	public string GetTemplateName()
	{
		return templateName;
	}

	public void SetTemplateName(string value)
	{
		templateName = value;
	}

	public int GetQuality()
	{
		return quality;
	}

	public void SetQuality(int value)
	{
		quality = value;
	}

	public string GetBaseUrl()
	{
		return baseUrl;
	}

	public void SetBaseUrl(string value)
	{
		baseUrl = value;
	}

	public bool GetJavaScriptEnabled()
	{
		return javaScriptEnabled;
	}

	public void SetJavaScriptEnabled(bool value)
	{
		javaScriptEnabled = value;
	}

	public bool GetWaitForIdle()
	{
		return waitForIdle;
	}

	public void SetWaitForIdle(bool value)
	{
		waitForIdle = value;
	}

	private LayoutDocument GetLayoutDocument()
	{
		return layoutDocument;
	}

	private void SetLayoutDocument(LayoutDocument value)
	{
		layoutDocument = value;
	}

	public CertificateOptions GetBrowserOptions()
	{
		return browserOptions;
	}

	public void SetBrowserOptions(CertificateOptions value)
	{
		browserOptions = value;
	}

	public string GetMimeType()
	{
		return mimeType;
	}

	public void SetMimeType(string value)
	{
		mimeType = value;
	}

	public bool GetAllowCache()
	{
		return allowCache;
	}

	public void SetAllowCache(bool value)
	{
		allowCache = value;
	}

	public bool GetIgnoreSslErrors()
	{
		return ignoreSslErrors;
	}

	public void SetIgnoreSslErrors(bool value)
	{
		ignoreSslErrors = value;
	}

	public bool GetAutoClose()
	{
		return autoClose;
	}

	public void SetAutoClose(bool value)
	{
		autoClose = value;
	}

	public string GetContentType()
	{
		return contentType;
	}

	public void SetContentType(string value)
	{
		contentType = value;
	}

	public int GetErrorCode()
	{
		return errorCode;
	}

	public void SetErrorCode(int value)
	{
		errorCode = value;
	}

	public string GetReferrer()
	{
		return referrer;
	}

	public void SetReferrer(string value)
	{
		referrer = value;
	}

	public string GetUserName()
	{
		return userName;
	}

	public void SetUserName(string value)
	{
		userName = value;
	}

	public string GetPassword()
	{
		return password;
	}

	public void SetPassword(string value)
	{
		password = value;
	}

	public string GetDomain()
	{
		return domain;
	}

	public void SetDomain(string value)
	{
		domain = value;
	}

	public bool GetHasImage()
	{
		return hasImage;
	}

	public void SetHasImage(bool value)
	{
		hasImage = value;
	}

	/// <summary>
	/// True only when image output is flagged and the output height is positive. A zero or negative
	/// height means no image size can be used.
	/// </summary>
	private bool HasImageHeight()
	{
		if (GetHasImage() && GetOutputSize().Height > 0)
		{
			return true;
		}
		return false;
	}

	public bool CanRenderImage()
	{
		return HasImageHeight();
	}

	/// <summary>
	/// Multiplies pixels by 0.75 (96 pixels to 72 points), so a height of 1024 gives 768.
	/// </summary>
	public double GetHeightInPoints()
	{
		return (double)GetOutputSize().Height * 0.75;
	}

	public List<int> GetPageIndices()
	{
		return pageIndices;
	}

	public string GetStatusMessage()
	{
		return statusMessage;
	}

	public void SetStatusMessage(string value)
	{
		statusMessage = value;
	}

	/// <summary>
	/// Returns immediately if a path is already set. On non-Windows platforms it stores a fixed
	/// value. On Windows it tries a folder next to the entry assembly, which can be null in some
	/// hosts, then a folder next to the executing assembly, recording each parent for the error
	/// message. If neither candidate exists as a directory, or any step throws, it stores a
	/// formatted fallback and sets executableNotFound.
	/// </summary>
	private void ResolveExecutablePath(string executableName)
	{
		if (!string.IsNullOrEmpty(GetExecutablePath()))
		{
			return;
		}
		if (!RuntimeInformation.IsOSPlatform(OSPlatform.Windows))
		{
			SetExecutablePath(dxb.ajdo(-75727795));
			return;
		}
		try
		{
			string text = string.Empty;
			Assembly entryAssembly = Assembly.GetEntryAssembly();
			if (entryAssembly != null)
			{
				Uri uri = new Uri(entryAssembly.EscapedCodeBase);
				text = Path.Combine(Path.GetDirectoryName(uri.LocalPath), executableName);
				LongPathHelper.AddUniqueParentDirectory(searchedDirectories, text);
			}
			if (!string.IsNullOrEmpty(text) && LongPathHelper.DirectoryExists(text))
			{
				SetExecutablePath(text);
				return;
			}
			Uri uri2 = new Uri(Assembly.GetExecutingAssembly().EscapedCodeBase);
			text = Path.Combine(Path.GetDirectoryName(uri2.LocalPath), executableName);
			LongPathHelper.AddUniqueParentDirectory(searchedDirectories, text);
			if (LongPathHelper.DirectoryExists(text))
			{
				SetExecutablePath(text);
			}
			else
			{
				SetExecutablePath(string.Format(dxb.ajdo(-75727619), executableName));
				executableNotFound = true;
			}
		}
		catch (Exception ex)
		{
			logger.LogTrace(dxb.ajdo(-75727730), ex.Message);
			SetExecutablePath(string.Format(dxb.ajdo(-75727619), executableName));
			executableNotFound = true;
		}
	}

	public byte[] RenderBytes(string url, out LayoutDocument layout, out string message)
	{
		return RenderUrlBytes(url, allowFile: false, out layout, out message);
	}

	/// <summary>
	/// UriBuilder turns a plain local path into a file URI, so the IsFile check also catches bare
	/// paths. The worker thread writes Result, IsFatal, Error and InnerError on the context, and
	/// they are read only after Join returns. This method therefore blocks the caller for the whole
	/// render.
	/// </summary>
	private byte[] RenderUrlBytes(string url, bool allowFile, out LayoutDocument layout, out string message)
	{
		ThreadRenderContext context = new ThreadRenderContext();
		context.Owner = this;
		context.Source = url;
		UriBuilder uriBuilder = new UriBuilder(context.Source);
		if (restrictFileUris && !allowFile && uriBuilder.Uri.IsFile)
		{
			throw new Exception(dxb.ajdo(-75727763));
		}
		// The normalized absolute URI replaces the caller's text, so the worker sees the same form
		// that the file check examined.
		context.Source = uriBuilder.Uri.ToString();
		outputKind = dxb.ajdo(-75652869);
		ResolveExecutablePath(dxb.ajdo(-75727853));
		string text = LongPathHelper.NormalizePath(GetExecutablePath());
		// Captured before SetExecutablePath below, because that call resets executableNotFound.
		bool notFound = executableNotFound;
		if (RuntimeInformation.IsOSPlatform(OSPlatform.Windows) && !LongPathHelper.FileExists(text))
		{
			SetExecutablePath(Path.Combine(text, dxb.ajdo(-75671282)));
		}
		// The path is checked only after the Windows file name has been appended, so on Windows
		// this tests the actual executable file rather than its folder.
		if (!LongPathHelper.FileExists(GetExecutablePath()))
		{
			string text2 = BuildNotFoundMessage(notFound, dxb.ajdo(-75727853), text);
			logger.LogError(text2);
			throw new Exception(text2);
		}
		logger.LogTrace(dxb.ajdo(-75727811), context.Source);
		context.Result = null;
		context.IsFatal = false;
		context.Error = null;
		context.InnerError = null;
		Thread thread = new Thread(context.Run);
		// The worker is set to a single-threaded apartment on Windows only; elsewhere the thread
		// keeps its default state.
		if (RuntimeInformation.IsOSPlatform(OSPlatform.Windows))
		{
			thread.SetApartmentState(ApartmentState.STA);
		}
		thread.Start();
		thread.Join();
		if (context.Error != null)
		{
			logger.LogTrace(dxb.ajdo(-75727408), context.Source, context.Error);
			if (context.InnerError != null)
			{
				logger.LogTrace(dxb.ajdo(-75727472), context.InnerError);
			}
			// A fatal error becomes UrlException, which lets the TryRender methods report isFatal
			// = true. Any other error becomes a plain Exception carrying the inner text appended
			// with a separator.
			if (context.IsFatal)
			{
				throw new UrlException(context.Error);
			}
			if (!string.IsNullOrEmpty(context.InnerError))
			{
				context.Error = context.Error + dxb.ajdo(-75665965) + context.InnerError;
			}
			throw new Exception(context.Error);
		}
		if (!GetWaitForIdle())
		{
			// When not waiting for idle, no layout is returned, even if an earlier call stored
			// one.
			SetLayoutDocument(null);
		}
		layout = GetLayoutDocument();
		message = GetStatusMessage();
		return context.Result;
	}

	public Image RenderToImage(string url)
	{
		return RenderUrlImage(url, allowFile: false);
	}

	/// <summary>
	/// Follows the same steps as RenderUrlBytes but returns the Image from the context, has no
	/// inner-error text, and does not touch the layout or status message.
	/// </summary>
	private Image RenderUrlImage(string url, bool allowFile)
	{
		ImageThreadContext context = new ImageThreadContext();
		context.Owner = this;
		context.Source = url;
		UriBuilder uriBuilder = new UriBuilder(context.Source);
		if (restrictFileUris && !allowFile && uriBuilder.Uri.IsFile)
		{
			throw new Exception(dxb.ajdo(-75727763));
		}
		context.Source = uriBuilder.Uri.ToString();
		outputKind = dxb.ajdo(-75632916);
		ResolveExecutablePath(dxb.ajdo(-75727853));
		string text = LongPathHelper.NormalizePath(GetExecutablePath());
		bool notFound = executableNotFound;
		if (RuntimeInformation.IsOSPlatform(OSPlatform.Windows) && !LongPathHelper.FileExists(text))
		{
			SetExecutablePath(Path.Combine(text, dxb.ajdo(-75671282)));
		}
		if (!LongPathHelper.FileExists(GetExecutablePath()))
		{
			string text2 = BuildNotFoundMessage(notFound, dxb.ajdo(-75727853), text);
			logger.LogError(text2);
			throw new Exception(text2);
		}
		logger.LogTrace(dxb.ajdo(-75727439), context.Source);
		context.Image = null;
		context.IsFatal = false;
		context.Error = null;
		Thread thread = new Thread(context.Run);
		if (RuntimeInformation.IsOSPlatform(OSPlatform.Windows))
		{
			thread.SetApartmentState(ApartmentState.STA);
		}
		thread.Start();
		thread.Join();
		if (context.Error != null)
		{
			logger.LogTrace(dxb.ajdo(-75727408), context.Source, context.Error);
			if (context.IsFatal)
			{
				throw new UrlException(context.Error);
			}
			throw new Exception(context.Error);
		}
		return context.Image;
	}

	/// <summary>
	/// The temporary file path depends on two settings. With no stem, the file is a GUID-named file
	/// in the cache folder, or in the temp path if no cache folder is set. With a stem, a new GUID
	/// subfolder holds stem plus extension, and an empty cache folder is first set to the temp path
	/// for good. A configured cache folder that does not exist throws DirectoryNotFoundException.
	/// </summary>
	public byte[] RenderFileBytes(string html, string baseUrl, out LayoutDocument layout, out string message)
	{
		string text;
		if (string.IsNullOrEmpty(GetFileStem()))
		{
			if (!string.IsNullOrEmpty(GetCacheDirectory()))
			{
				if (!Directory.Exists(GetCacheDirectory()))
				{
					throw new DirectoryNotFoundException(dxb.ajdo(-75727495));
				}
				text = Path.GetFullPath(Path.Combine(GetCacheDirectory(), Guid.NewGuid().ToString() + dxb.ajdo(-75727507)));
			}
			else
			{
				text = Path.GetTempPath() + Guid.NewGuid().ToString() + dxb.ajdo(-75727507);
			}
		}
		else if (!string.IsNullOrEmpty(GetCacheDirectory()))
		{
			if (!Directory.Exists(GetCacheDirectory()))
			{
				throw new DirectoryNotFoundException(dxb.ajdo(-75727495));
			}
			Guid value = Guid.NewGuid();
			text = Path.Combine(Directory.CreateDirectory(Path.Combine(GetCacheDirectory(), value.ToString())).FullName, GetFileStem() + dxb.ajdo(-75727507));
		}
		else
		{
			SetCacheDirectory(Path.GetTempPath());
			Guid value2 = Guid.NewGuid();
			text = Path.Combine(Directory.CreateDirectory(Path.Combine(GetCacheDirectory(), value2.ToString())).FullName, GetFileStem() + dxb.ajdo(-75727507));
		}
		// The base address is inserted only when both html and baseUrl are non-empty. A baseUrl
		// that fails the validation pattern is replaced by a fixed value, and the formatted
		// element is inserted immediately after the end of the named group in the first match.
		if (html.Length != 0 && baseUrl != null && baseUrl != string.Empty)
		{
			if (!Regex.IsMatch(baseUrl, dxb.ajdo(-75727612)))
			{
				baseUrl = dxb.ajdo(-75674306);
			}
			Match match = Regex.Match(html, dxb.ajdo(-75728243), RegexOptions.IgnoreCase);
			if (match.Success && !string.IsNullOrEmpty(baseUrl))
			{
				Group group = match.Groups[dxb.ajdo(-75728193)];
				html = html.Insert(group.Index + group.Length, string.Format(dxb.ajdo(-75728320), baseUrl));
			}
		}
		// CreateNew throws if the file already exists; the GUID in every path keeps this from
		// happening in normal use.
		using (FileStream fileStream = new FileStream(text, FileMode.CreateNew))
		{
			byte[] bytes = GetTextEncoding().GetBytes(html);
			fileStream.Write(bytes, 0, bytes.Length);
		}
		// allowFile is true because the input is this method's own temporary file, which
		// restrictFileUris would otherwise reject.
		byte[] result;
		try
		{
			result = RenderUrlBytes(text, allowFile: true, out layout, out message);
		}
		finally
		{
			// This cleanup runs whether the render returns or throws.
			DeleteFileIfExists(text);
			if (!string.IsNullOrEmpty(GetFileStem()))
			{
				// Parent of the file path is the GUID folder created above. It exists only in the stem
				// branches, which is why the folder is deleted only when a stem is set.
				DirectoryInfo directoryInfo = new DirectoryInfo(text);
				Directory.Delete(directoryInfo.Parent.FullName, recursive: true);
			}
		}
		return result;
	}

	/// <summary>
	/// Mirrors RenderFileBytes for images, with one difference: in the stem branch with no cache
	/// folder it creates the GUID folder under the temp path without storing that path in
	/// cacheDirectory.
	/// </summary>
	public Image RenderFileImage(string html, string baseUrl)
	{
		string text;
		if (string.IsNullOrEmpty(GetFileStem()))
		{
			if (!string.IsNullOrEmpty(GetCacheDirectory()))
			{
				if (!Directory.Exists(GetCacheDirectory()))
				{
					throw new DirectoryNotFoundException(dxb.ajdo(-75727495));
				}
				text = Path.GetFullPath(Path.Combine(GetCacheDirectory(), Guid.NewGuid().ToString() + dxb.ajdo(-75727507)));
			}
			else
			{
				text = Path.GetTempPath() + Guid.NewGuid().ToString() + dxb.ajdo(-75727507);
			}
		}
		else if (!string.IsNullOrEmpty(GetCacheDirectory()))
		{
			if (!Directory.Exists(GetCacheDirectory()))
			{
				throw new DirectoryNotFoundException(dxb.ajdo(-75727495));
			}
			text = Path.Combine(Directory.CreateDirectory(Path.Combine(GetCacheDirectory(), Guid.NewGuid().ToString())).FullName, GetFileStem() + dxb.ajdo(-75727507));
		}
		else
		{
			text = Path.Combine(Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())).FullName, GetFileStem() + dxb.ajdo(-75727507));
		}
		if (html.Length != 0 && baseUrl != null && baseUrl != string.Empty)
		{
			if (!Regex.IsMatch(baseUrl, dxb.ajdo(-75727612)))
			{
				baseUrl = dxb.ajdo(-75674306);
			}
			Match match = Regex.Match(html, dxb.ajdo(-75728243), RegexOptions.IgnoreCase);
			if (match.Success && !string.IsNullOrEmpty(baseUrl))
			{
				Group group = match.Groups[dxb.ajdo(-75728193)];
				html = html.Insert(group.Index + group.Length, string.Format(dxb.ajdo(-75728320), baseUrl));
			}
		}
		using (FileStream fileStream = new FileStream(text, FileMode.CreateNew))
		{
			byte[] bytes = GetTextEncoding().GetBytes(html);
			fileStream.Write(bytes, 0, bytes.Length);
		}
		Image result;
		try
		{
			result = RenderUrlImage(text, allowFile: true);
		}
		finally
		{
			DeleteFileIfExists(text);
			if (!string.IsNullOrEmpty(GetFileStem()))
			{
				DirectoryInfo directoryInfo = new DirectoryInfo(text);
				Directory.Delete(directoryInfo.Parent.FullName, recursive: true);
			}
		}
		return result;
	}

	private void DeleteFileIfExists(string path)
	{
		if (File.Exists(path))
		{
			File.Delete(path);
		}
	}

	/// <summary>
	/// Creates a fresh GUID folder and stores it as the working directory. A configured cache
	/// folder must already exist; otherwise the temp path is written into cacheDirectory and then
	/// used.
	/// </summary>
	private void CreateWorkingDirectory()
	{
		if (!string.IsNullOrEmpty(GetCacheDirectory()))
		{
			if (!Directory.Exists(GetCacheDirectory()))
			{
				throw new DirectoryNotFoundException(dxb.ajdo(-75728280) + GetCacheDirectory() + dxb.ajdo(-75728267));
			}
			string directory = GetCacheDirectory();
			Guid guid = Guid.NewGuid();
			DirectoryInfo directoryInfo = Directory.CreateDirectory(Path.Combine(directory, guid.ToString()));
			SetWorkingDirectory(directoryInfo.FullName);
			return;
		}
		SetCacheDirectory(Path.GetTempPath());
		if (Directory.Exists(GetCacheDirectory()))
		{
			string directory2 = GetCacheDirectory();
			Guid guid2 = Guid.NewGuid();
			DirectoryInfo directoryInfo2 = Directory.CreateDirectory(Path.Combine(directory2, guid2.ToString()));
			SetWorkingDirectory(directoryInfo2.FullName);
			return;
		}
		throw new DirectoryNotFoundException(dxb.ajdo(-75728280) + GetCacheDirectory() + dxb.ajdo(-75728267));
	}

	/// <summary>
	/// A failed delete, for example because a file is still locked, does not throw. It queues
	/// DeleteWorkingDirectoryDeferred instead, so the TryRender finally blocks never replace the
	/// original error.
	/// </summary>
	private void DeleteWorkingDirectory()
	{
		try
		{
			if (Directory.Exists(GetWorkingDirectory()))
			{
				Directory.Delete(new DirectoryInfo(GetWorkingDirectory()).FullName, recursive: true);
			}
		}
		catch (Exception)
		{
			cleanupTasks.Add(Task.Factory.StartNew(DeleteWorkingDirectoryDeferred));
		}
	}

	/// <summary>
	/// Makes up to 10 attempts, each preceded by a 100 ms pause, for about one second in total. The
	/// loop ends on the first success or when the working directory no longer exists. After ten
	/// failures it stops, leaving only trace log entries.
	/// </summary>
	private void DeleteDirectoryWithRetry(string directory)
	{
		bool flag = true;
		int num = 0;
		while (flag && num < 10)
		{
			Thread.Sleep(100);
			num++;
			try
			{
				if (Directory.Exists(GetWorkingDirectory()))
				{
					Directory.Delete(new DirectoryInfo(directory).FullName, recursive: true);
				}
				flag = false;
			}
			catch (Exception ex)
			{
				logger.LogTrace(dxb.ajdo(-75728382), num, ex.Message);
				flag = true;
			}
		}
	}

	/// <summary>
	/// Blocks until all queued deletions finish. Clearing the list afterwards stops later calls
	/// from waiting on the same tasks again.
	/// </summary>
	private void WaitForCleanup()
	{
		if (cleanupTasks.Count > 0)
		{
			logger.LogTrace(dxb.ajdo(-75728330));
			Task.WaitAll(cleanupTasks.ToArray());
			cleanupTasks.Clear();
			logger.LogTrace(dxb.ajdo(-75727902));
		}
	}

	/// <summary>
	/// Render failures are reported through the ref parameters rather than thrown. Because Wait
	/// wraps failures in an AggregateException, a UrlException usually arrives as InnerException.
	/// Three known inner messages are mapped to fixed non-fatal texts, and innerError receives the
	/// inner message whenever one exists. The working folder is deleted in finally, and the method
	/// then waits for any deferred deletion.
	/// </summary>
	public void TryRenderBytes(string url, ref byte[] result, ref bool isFatal, ref string error, ref string innerError)
	{
		try
		{
			CreateWorkingDirectory();
			// Runs before RenderAsync so that extra thread-pool workers are available as soon as
			// the render starts.
			EnsureMinThreads();
			RenderAsync(url).Wait();
			result = GetRenderedBytes();
		}
		catch (UrlException ex)
		{
			isFatal = true;
			error = ex.Message;
		}
		catch (Exception ex2)
		{
			if (ex2.InnerException != null && ex2.InnerException is UrlException)
			{
				isFatal = true;
				error = ex2.InnerException.Message;
			}
			else if (ex2.InnerException != null && ex2.InnerException.Message == dxb.ajdo(-75736506))
			{
				isFatal = false;
				error = dxb.ajdo(-75727973);
			}
			else if (ex2.InnerException != null && ex2.InnerException.Message == dxb.ajdo(-75735066))
			{
				isFatal = false;
				error = dxb.ajdo(-75727947);
			}
			else if (ex2.InnerException != null && ex2.InnerException.Message == dxb.ajdo(-75735281))
			{
				isFatal = false;
				error = dxb.ajdo(-75728099);
			}
			else
			{
				isFatal = false;
				error = ex2.Message;
			}
			if (ex2.InnerException != null)
			{
				innerError = ex2.InnerException.Message;
			}
		}
		finally
		{
			DeleteWorkingDirectory();
		}
		WaitForCleanup();
	}

	/// <summary>
	/// A null result is turned into an exception and reported as a non-fatal error. The
	/// MemoryStream is left open, because Image.FromStream needs its stream for as long as the
	/// image is used.
	/// </summary>
	public void TryRenderImage(string url, ref Image image, ref bool isFatal, ref string error)
	{
		try
		{
			CreateWorkingDirectory();
			EnsureMinThreads();
			RenderAsync(url).Wait();
			if (GetRenderedBytes() == null)
			{
				throw new Exception(dxb.ajdo(-75728646));
			}
			image = Image.FromStream(new MemoryStream(GetRenderedBytes()));
		}
		catch (UrlException ex)
		{
			isFatal = true;
			error = ex.Message;
		}
		catch (Exception ex2)
		{
			if (ex2.InnerException != null && ex2.InnerException is UrlException)
			{
				isFatal = true;
				error = ex2.InnerException.Message;
			}
			else
			{
				isFatal = false;
				error = ex2.Message;
			}
		}
		finally
		{
			DeleteWorkingDirectory();
		}
		WaitForCleanup();
	}

	private void OnParseError(object sender, ErrorEvent e)
	{
		// The three handlers below append to statusMessage and never clear it, so the text grows
		// across events until SetStatusMessage is called.
		SetStatusMessage(GetStatusMessage() + e.Error + dxb.ajdo(-75728751));
	}

	private void OnPageMessage(object sender, MessageEventArgs3 e)
	{
		SetStatusMessage(GetStatusMessage() + e.Message + dxb.ajdo(-75728751));
	}

	private void OnConsoleMessage(object sender, ConsoleEvent e)
	{
		// Each console entry records its text, source URL, line and column through a format
		// string.
		SetStatusMessage(GetStatusMessage() + string.Format(dxb.ajdo(-75728721), e.Message.Text, e.Message.Location.URL, e.Message.Location.LineNumber, e.Message.Location.ColumnNumber));
	}

	/// <summary>
	/// Converts points to pixels by multiplying by 4/3, so 72 points give 96 pixels. The decimal
	/// type keeps the ratio free of float rounding.
	/// </summary>
	private decimal PointsToPixels(float value)
	{
		return (decimal)value * new decimal(4) / new decimal(3);
	}

	/// <summary>
	/// The inverse of PointsToPixels, multiplying by 3/4, so 96 pixels give 72 points.
	/// </summary>
	private decimal PixelsToPoints(decimal value)
	{
		return value * new decimal(3) / new decimal(4);
	}

	/// <summary>
	/// Reads workingDirectory when the task runs, not when it was queued.
	/// </summary>
	private void DeleteWorkingDirectoryDeferred()
	{
		DeleteDirectoryWithRetry(GetWorkingDirectory());
	}

	/// <summary>
	/// Handles intercepted browser requests. File addresses are aborted when restricted and not
	/// allowed. When form data exists, the request becomes a POST with an encoded body and extra
	/// header. Otherwise it continues unchanged.
	/// </summary>
	private sealed class PostFormContext
	{
		public WebPageRenderer Owner;

		public bool AllowFileRequest;

		/// <summary>
		/// The method is async void, so callers cannot await it or observe its exceptions; the
		/// catch below turns failures into an unchanged continuation.
		/// </summary>
		public async void HandleRequest(RequestEventArgs args)
		{
			bool failed = false;
			try
			{
				Uri uri = new Uri(args.Request.Url);
				if (Owner.restrictFileUris && uri.IsFile && !AllowFileRequest)
				{
					Owner.logger.LogTrace(dxb.ajdo(-75652326) + args.Request.Url);
					await args.Request.HandleAsync(AbortOverrides.Failed, null).ConfigureAwait(false);
				}
				else if (Owner.GetFormData() != null && Owner.GetFormData().Count > 0)
				{
					// The body is built as encoded key, separator, encoded value for each pair,
					// joined by a separator. For example, the value "x y" is encoded by
					// HttpUtility.UrlEncode as "x+y".
					string text = string.Empty;
					foreach (KeyValuePair<string, string> item in Owner.GetFormData())
					{
						if (text != string.Empty)
						{
							text += dxb.ajdo(-75684138);
						}
						text = text + HttpUtility.UrlEncode(item.Key) + dxb.ajdo(-75690221) + HttpUtility.UrlEncode(item.Value);
					}
					if (Owner.GetRequestHeaders() == null)
					{
						// Creates the shared header dictionary on first use; it stays on the owner
						// for later requests.
						Owner.SetRequestHeaders(new Dictionary<string, string>());
					}
					Owner.GetRequestHeaders()[dxb.ajdo(-75665143)] = dxb.ajdo(-75652296);
					ContinueOverrides overrides = new ContinueOverrides
					{
						Method = HttpMethod.Post,
						PostData = text,
						Headers = Owner.GetRequestHeaders()
					};
					await args.Request.HandleAsync(overrides, null).ConfigureAwait(false);
				}
				else
				{
					await args.Request.HandleAsync((ContinueOverrides)null, null).ConfigureAwait(false);
				}
			}
			catch
			{
				failed = true;
			}
			if (failed)
			{
				await args.Request.HandleAsync((ContinueOverrides)null, null).ConfigureAwait(false);
			}
			// The file allowance is reset after every request, so setting AllowFileRequest permits
			// only the next request.
			AllowFileRequest = false;
		}
	}

	private sealed partial class ThreadRenderContext
	{
		/// <summary>
		/// Set by RenderUrlBytes before the thread starts. The worker reaches the renderer's
		/// settings through it.
		/// </summary>
		public WebPageRenderer Owner;

		public string Source;

		/// <summary>
		/// Written by the worker thread and read only after Join returns, so no locking is needed.
		/// </summary>
		public byte[] Result;

		/// <summary>
		/// True marks a failure that RenderUrlBytes rethrows as UrlException rather than a plain
		/// Exception.
		/// </summary>
		public bool IsFatal;

		public string Error;

		/// <summary>
		/// Appended to Error when non-empty, and logged separately.
		/// </summary>
		public string InnerError;
	}

	private sealed partial class ImageThreadContext
	{
		/// <summary>
		/// Same role as ThreadRenderContext.Owner, but for image jobs started by RenderUrlImage.
		/// </summary>
		public WebPageRenderer Owner;

		public string Source;

		/// <summary>
		/// Read by RenderUrlImage after Join; it remains null when the worker reports an error.
		/// </summary>
		public Image Image;

		public bool IsFatal;

		public string Error;
	}
}
