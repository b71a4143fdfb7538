/*
 * Launches a helper executable with its standard input and output redirected to anonymous pipes.
 * It streams the conversion settings and a fixed series of length-prefixed strings into the
 * helper, then parses the reply from the output pipe. Initialize chooses the helper path once, at
 * construction. AttachToProcess does all of the work and must run before the getters return
 * anything useful. Every pipe transfer goes through WritePipe or ReadPipe, which run it on a
 * separate thread bounded by the settings' extended timeout. Results are stored in fileStreams,
 * recordEntries, layout and documentName; failures set failed and errorMessage instead of throwing
 * to the caller.
 */
using System;
using System.Runtime.InteropServices;
using System.Security;
using System.Security.Principal;
using System.Collections;
using System.Reflection;
using System.Diagnostics;
using System.IO;
using Microsoft.Extensions.Logging;
using System.Threading;

internal sealed partial class PackageLoader
{
	/// <summary>
	/// Creation flag passed to both process-creation calls, so the helper starts without a console
	/// window.
	/// </summary>
	private const uint CREATE_NO_WINDOW = 0x08000000;

	/// <summary>
	/// Maps the status codes the helper can report, 0 through 8, to message text. It is filled once
	/// by the static constructor and is only read afterwards, during the reply check in
	/// AttachToProcess.
	/// </summary>
	private static Hashtable errorMessages;

	/// <summary>
	/// Set to 999 when the reply header is malformed, or to the helper's own status code when the
	/// helper reports one. Every other failure leaves it at its previous value.
	/// </summary>
	private int errorCode;

	/// <summary>
	/// Cleared at the start of AttachToProcess and set on every failure path. Callers check it
	/// through HasFailed, because failures are not thrown.
	/// </summary>
	private bool failed;

	private byte[] payload;

	private ConversionOptions settings;

	/// <summary>
	/// Created only when scripting is enabled in the settings. It stays empty of reply data when
	/// the helper signals that no layout section follows.
	/// </summary>
	private LayoutDocument layout;

	private string documentName;

	/// <summary>
	/// Holds one ImageHolder for each image the helper returns, in the order the images were read.
	/// </summary>
	private ArrayList fileStreams = new ArrayList();

	/// <summary>
	/// Holds one MemoryFileHandle for each attached file the helper returns.
	/// </summary>
	private ArrayList recordEntries = new ArrayList();

	/// <summary>
	/// stdInRead and stdOutWrite are the child's ends of the two pipes and are closed in this
	/// process right after launch. stdInWrite and stdOutRead stay with this object, for sending and
	/// for receiving.
	/// </summary>
	private IntPtr stdInRead = IntPtr.Zero;

	private IntPtr stdInWrite = IntPtr.Zero;

	private IntPtr stdOutRead = IntPtr.Zero;

	private IntPtr stdOutWrite = IntPtr.Zero;

	/// <summary>
	/// Scratch native memory shared by the marshaling code and the Read helpers. Each user frees it
	/// and resets it to zero, so ReleaseResources only frees whatever an interrupted step left
	/// behind.
	/// </summary>
	private IntPtr buffer = IntPtr.Zero;

	/// <summary>
	/// Static lock shared by all instances. It is held while the pipes are created and the helper
	/// is launched.
	/// </summary>
	private static object syncRoot;

	private Process helperProcess;

	private string errorMessage = string.Empty;

	/// <summary>
	/// Full path of the helper executable, settled by Initialize and checked for existence at the
	/// start of AttachToProcess.
	/// </summary>
	private string workerPath = string.Empty;

	private ILoggerFactory loggerFactory = null;
	private ILogger logger = null;

	static PackageLoader()
	{
		errorMessages = new Hashtable();
		syncRoot = new object();
		// Codes that have no entry here fall back to a default message when the reply is checked.
		errorMessages[0] = StringResolver.Decode(-75732606);
		errorMessages[1] = StringResolver.Decode(-75732579);
		errorMessages[2] = StringResolver.Decode(-75732549);
		errorMessages[3] = StringResolver.Decode(-75732671);
		errorMessages[4] = StringResolver.Decode(-75732627);
		errorMessages[5] = StringResolver.Decode(-75732618);
		errorMessages[6] = StringResolver.Decode(-75732718);
		errorMessages[7] = StringResolver.Decode(-75732697);
		errorMessages[8] = StringResolver.Decode(-75733299);
	}

	/// <summary>
	/// Builds its own LoggerFactory, so trace and error output goes wherever an unconfigured
	/// factory sends it.
	/// </summary>
	public PackageLoader(ConversionOptions options)
	{
		loggerFactory = new LoggerFactory();
		logger = loggerFactory.CreateLogger<PackageLoader>();

		Initialize(options);
	}

	/// <summary>
	/// A null factory is replaced with a new LoggerFactory inside SetLoggerFactory.
	/// </summary>
	public PackageLoader(ConversionOptions options, ILoggerFactory factory)
	{
		SetLoggerFactory(factory);
		Initialize(options);
	}

	/// <summary>
	/// Searches three places in order for the helper: the entry assembly's folder, this assembly's
	/// folder, then that folder's parent. The parent folder is used without an existence check; a
	/// missing file is reported later by AttachToProcess. If probing throws, the folder becomes
	/// empty, leaving only the bare file name, which resolves against the current directory. A
	/// non-empty GetTitle value from the settings replaces the probed path entirely.
	/// </summary>
	private void Initialize(ConversionOptions options)
	{
		string _workPath = "";
		string _pdfWork = StringResolver.Decode(-75733267);
		settings = options;
		string tmpDir = string.Empty;

		try
		{
			// GetEntryAssembly returns null when there is no managed entry point. In that case
			// _workPath stays empty and the search moves on to this assembly's folder.
			Assembly dllAssembly = Assembly.GetEntryAssembly();
			if (dllAssembly != null)
			{
				// EscapedCodeBase is routed through Uri so that LocalPath yields a plain
				// file-system path with escapes such as %20 decoded.
				Uri tmpUri = new Uri(dllAssembly.EscapedCodeBase);
				tmpDir = Path.GetDirectoryName(tmpUri.LocalPath);
				_workPath = Path.Combine(tmpDir, _pdfWork);
			}

			// first try near the executable
			if (!string.IsNullOrEmpty(_workPath) && File.Exists(_workPath))
			{
				logger.LogTrace(StringResolver.Decode(-75733257), _workPath);
			}
			else
			{
				logger.LogTrace(StringResolver.Decode(-75733317), _workPath);

				// try near this assembly
				Uri assemblyUri = new Uri(Assembly.GetExecutingAssembly().EscapedCodeBase);
				tmpDir = Path.GetDirectoryName(assemblyUri.LocalPath);
				_workPath = Path.Combine(tmpDir, _pdfWork);

				if (!string.IsNullOrEmpty(_workPath) && File.Exists(_workPath))
				{
					logger.LogTrace(StringResolver.Decode(-75733257), _workPath);
				}
				else
				{
					logger.LogTrace(StringResolver.Decode(-75733317), _workPath);

					// Takes the parent directory, so bin\x64 becomes bin. The result is not
					// checked for the file.
					tmpDir = Path.GetDirectoryName(tmpDir);
					_workPath = Path.Combine(tmpDir, _pdfWork);
				}
			}
		}
		catch (Exception ex)
		{
			logger.LogTrace(StringResolver.Decode(-75733405), ex.Message);
			tmpDir = string.Empty;
		}

		// A non-empty value overrides whatever the search found.
		if (settings.GetTitle() != null && settings.GetTitle() != string.Empty)
		{
			workerPath = settings.GetTitle();
			return;
		}
		// tmpDir is whichever folder the search looked at last, or empty after an exception.
		workerPath = Path.Combine(tmpDir, _pdfWork);
	}

	/// <summary>
	/// Frees the scratch buffer, closes any pipe handle that is still set and kills the helper if
	/// one is attached. Kill and Close errors are swallowed, so it can follow a partial failure or
	/// a helper that has already exited. FreeHGlobal on IntPtr.Zero does nothing, so a cleared
	/// buffer is fine.
	/// </summary>
	[SecuritySafeCritical]
	public void ReleaseResources()
	{
		Marshal.FreeHGlobal(buffer);
		buffer = IntPtr.Zero;

		if (stdInRead != IntPtr.Zero) NativeMethods2.CloseHandle(stdInRead);
		if (stdInWrite != IntPtr.Zero) NativeMethods2.CloseHandle(stdInWrite);
		if (stdOutRead != IntPtr.Zero) NativeMethods2.CloseHandle(stdOutRead);
		if (stdOutWrite != IntPtr.Zero) NativeMethods2.CloseHandle(stdOutWrite);
		if (helperProcess != null)
		{
			try
			{
				helperProcess.Kill();
			} 
			catch
			{
			}
			try
			{
				helperProcess.Close();
			} 
			catch
			{
			}
			helperProcess = null;
		}
	}

	/// <summary>
	/// Runs one conversion in a fixed order. It checks the helper exists, creates the pipes,
	/// launches the helper and closes the child's ends. It then sends the settings, closes the
	/// input and reads the reply header, followed by the images, the files and the optional layout.
	/// Each stage that fails records a message, closes what it opened and returns. Unexpected
	/// exceptions reach the outer catch, which also disposes partial results.
	/// </summary>
	[SecuritySafeCritical]
	public void AttachToProcess()
	{
		failed = false;
		if (!File.Exists(workerPath))
		{
			errorMessage = string.Format(StringResolver.Decode(-75733448), workerPath);
			failed = true;
			logger.LogError(errorMessage);
			return;
		}

		logger.LogTrace(StringResolver.Decode(-75733111) + workerPath);

		int pid;
		IntPtr dataPtr;
		int length, length2;

		try
		{
			// The pipe ends are created inheritable, and a child inherits every inheritable
			// handle. This lock keeps another instance from launching its helper while this call's
			// pipe ends are open.
			lock (syncRoot)
			{
				NativeMethods2.MappingSettings structure = default(NativeMethods2.MappingSettings);
				// The structure's size field is filled before the Win32 calls use it.
				// InheritHandle = 1 makes the created pipe handles inheritable.
				uint attributesSize = (uint)Marshal.SizeOf<NativeMethods2.MappingSettings>(structure);
				structure.Length = attributesSize;
				structure.SecurityDescriptor = IntPtr.Zero;
				structure.InheritHandle = 1;
				// 8 * 1048576 = 8,388,608 bytes is the buffer size requested for each pipe.
				if (NativeMethods2.CreatePipe(
					out stdInRead, 
					out stdInWrite, 
					ref structure,
					8 * 1048576u) == 0)
				{
					uint lastError = NativeMethods2.GetLastError();
					errorMessage = string.Format(StringResolver.Decode(-75733084), lastError);
					failed = true;
					return;
				}
				// If the second pipe fails, both ends of the first pipe are closed before
				// returning.
				if (NativeMethods2.CreatePipe(
					out stdOutRead, 
					out stdOutWrite, 
					ref structure,
					8 * 1048576u) == 0)
				{
					uint lastError = NativeMethods2.GetLastError();
					errorMessage = string.Format(StringResolver.Decode(-75733084), lastError);
					failed = true;
					NativeMethods2.CloseHandle(stdInRead);
					stdInRead = IntPtr.Zero;
					NativeMethods2.CloseHandle(stdInWrite);
					stdInWrite = IntPtr.Zero;
					return;
				}
				// Both ends that stay in this process get SetHandleInformation with these flag
				// values before launch. If either call fails, all four handles are closed and the
				// attach fails.
				if (NativeMethods2.SetHandleInformation(stdInWrite, 1u, 0u) != 0 && NativeMethods2.SetHandleInformation(stdOutRead, 1u, 0u) != 0)
				{
					// The child receives stdInRead as standard input and stdOutWrite as standard
					// output through this startup info.
					NativeMethods2.ExtendedStartupInfo startupInfo = new NativeMethods2.ExtendedStartupInfo();
					startupInfo.Size = (uint)Marshal.SizeOf<NativeMethods2.ExtendedStartupInfo>(startupInfo);
					startupInfo.StdInput = stdInRead;
					startupInfo.StdOutput = stdOutWrite;
					startupInfo.Flags |= 256u;
					NativeMethods2.ProcessInfo processInformation = default;
					// The current Windows identity's token is duplicated and used first with
					// CreateProcessAsUser. If duplication or launch fails, that is only traced and
					// the code falls through to a plain CreateProcess.
					IntPtr threadHandle = WindowsIdentity.GetCurrent().Token;
					IntPtr hNewToken = IntPtr.Zero;
					structure.Length = (uint)Marshal.SizeOf<NativeMethods2.MappingSettings>(structure);
					structure.SecurityDescriptor = IntPtr.Zero;
					structure.InheritHandle = 1;
					bool could_create_process_with_user_token = true;
					if (NativeMethods2.DuplicateTokenEx(
						threadHandle, 
						1u << 28, 
						ref structure, 
						2,
						1,
						ref hNewToken) == 0)
					{
						uint lastError = NativeMethods2.GetLastError();
						logger.LogTrace(StringResolver.Decode(-75733164), lastError);
						could_create_process_with_user_token = false;
					}
					else if (NativeMethods2.CreateProcessAsUser(
						hNewToken, 
						workerPath, 
						null,
						IntPtr.Zero, 
						IntPtr.Zero,
						1,
						CREATE_NO_WINDOW, 
						IntPtr.Zero, 
						null,
						ref startupInfo, 
						out processInformation) == 0)
					{
						uint lastError = NativeMethods2.GetLastError();
						logger.LogTrace(StringResolver.Decode(-75733185), lastError);
						could_create_process_with_user_token = false;
					}

					if (hNewToken != IntPtr.Zero) NativeMethods2.CloseHandle(hNewToken);

					if(could_create_process_with_user_token == false)
					{
						// Uses the same inheritance and creation flag as the token launch. Only
						// when this call also fails is the attach treated as failed.
						if (NativeMethods2.CreateProcess(
							workerPath, 
							null,
							IntPtr.Zero, 
							IntPtr.Zero, 
							1,
							CREATE_NO_WINDOW, 
							IntPtr.Zero, 
							null,
							ref startupInfo, 
							out processInformation) == 0)
						{
							uint lastError = NativeMethods2.GetLastError();
							errorMessage = string.Format(StringResolver.Decode(-75733887), lastError);
							failed = true;
							NativeMethods2.CloseHandle(stdInRead);
							stdInRead = IntPtr.Zero;
							NativeMethods2.CloseHandle(stdInWrite);
							stdInWrite = IntPtr.Zero;
							NativeMethods2.CloseHandle(stdOutRead);
							stdOutRead = IntPtr.Zero;
							NativeMethods2.CloseHandle(stdOutWrite);
							stdOutWrite = IntPtr.Zero;
							return;
						}
					}

					pid = (int)processInformation.ProcessId;

					// Closing the child's ends here leaves the helper holding the only copies.
					// Once the helper exits, reads on stdOutRead end instead of waiting on a
					// writer that still exists in this process.
					if (NativeMethods2.CloseHandle(stdInRead) == 0)
					{
						errorMessage = string.Format(StringResolver.Decode(-75733851));
						failed = true;
						NativeMethods2.CloseHandle(stdInWrite);
						stdInWrite = IntPtr.Zero;
						NativeMethods2.CloseHandle(stdOutRead);
						stdOutRead = IntPtr.Zero;
						NativeMethods2.CloseHandle(stdOutWrite);
						stdOutWrite = IntPtr.Zero;
						return;
					}

					stdInRead = IntPtr.Zero;

					if (NativeMethods2.CloseHandle(stdOutWrite) == 0)
					{
						errorMessage = string.Format(StringResolver.Decode(-75733894));
						failed = true;
						NativeMethods2.CloseHandle(stdInWrite);
						stdInWrite = IntPtr.Zero;
						NativeMethods2.CloseHandle(stdOutRead);
						stdOutRead = IntPtr.Zero;
						return;
					}

					stdOutWrite = IntPtr.Zero;

					// The raw process and thread handles are released; the helper is tracked
					// through a Process object looked up by pid instead.
					NativeMethods2.CloseHandle(processInformation.ProcessHandle);
					NativeMethods2.CloseHandle(processInformation.ThreadHandle);
				}
				else
				{
					uint lastError = NativeMethods2.GetLastError();
					errorMessage = string.Format(StringResolver.Decode(-75733979), lastError);
					failed = true;
					NativeMethods2.CloseHandle(stdInRead);
					stdInRead = IntPtr.Zero;
					NativeMethods2.CloseHandle(stdInWrite);
					stdInWrite = IntPtr.Zero;
					NativeMethods2.CloseHandle(stdOutRead);
					stdOutRead = IntPtr.Zero;
					NativeMethods2.CloseHandle(stdOutWrite);
					stdOutWrite = IntPtr.Zero;
					return;
				}
			}
			helperProcess = null;
			try
			{
				// GetProcessById throws when no process has that id, for example when the helper
				// has already exited. The exception is swallowed and handled below as null.
				helperProcess = Process.GetProcessById(pid);
			} 
			catch
			{
			}

			if (helperProcess == null)
			{
				errorMessage = string.Format(StringResolver.Decode(-75733535));
				failed = true;
				NativeMethods2.CloseHandle(stdInWrite);
				NativeMethods2.CloseHandle(stdOutRead);
				return;
			}
			length = 0;
			// The settings block goes first, as one raw write of its marshaled size.
			buffer = settings.MarshalSettingsToNative(out length);
			if (buffer == IntPtr.Zero)
			{
				errorMessage = string.Format(StringResolver.Decode(-75733610));
				failed = true;
				NativeMethods2.CloseHandle(stdInWrite);
				NativeMethods2.CloseHandle(stdOutRead);
				return;
			}
			else
			{
				try
				{
					// Each later string is sent as two writes: the size block that MarshalToNative
					// builds from the string's length, then the string's own bytes. The sequence
					// from base URL to encoded query is the order the bytes leave this process.
					// Adding, removing or moving a field changes the stream the helper receives.
					WritePipe(stdInWrite, buffer, (uint)length, settings.GetExtendedTimeout());
					length2 = 0;
					dataPtr = IntPtr.Zero;
					// The settings block is freed before buffer is reused. Each later pair frees
					// dataPtr after its write and buffer after the string write.
					Marshal.FreeHGlobal(buffer);
					length = 0;
					buffer = settings.MarshalStringToNative(settings.GetBaseUrl(), out length);
					length2 = 0;
					dataPtr = settings.MarshalToNative(length, out length2);
					WritePipe(stdInWrite, dataPtr, (uint)length2, settings.GetExtendedTimeout());
					Marshal.FreeHGlobal(dataPtr);
					WritePipe(stdInWrite, buffer, (uint)length, settings.GetExtendedTimeout());
					Marshal.FreeHGlobal(buffer);
					length = 0;
					buffer = settings.MarshalStringToNative(settings.GetHtmlContent(), out length);
					length2 = 0;
					dataPtr = settings.MarshalToNative(length, out length2);
					WritePipe(stdInWrite, dataPtr, (uint)length2, settings.GetExtendedTimeout());
					Marshal.FreeHGlobal(dataPtr);
					WritePipe(stdInWrite, buffer, (uint)length, settings.GetExtendedTimeout());
					Marshal.FreeHGlobal(buffer);
					length = 0;
					buffer = settings.MarshalStringToNative(settings.GetLocalFilePath(), out length);
					length2 = 0;
					dataPtr = settings.MarshalToNative(length, out length2);
					WritePipe(stdInWrite, dataPtr, (uint)length2, settings.GetExtendedTimeout());
					Marshal.FreeHGlobal(dataPtr);
					WritePipe(stdInWrite, buffer, (uint)length, settings.GetExtendedTimeout());
					Marshal.FreeHGlobal(buffer);
					length = 0;
					buffer = settings.MarshalStringToNative(settings.GetExtraParameter(), out length);
					length2 = 0;
					dataPtr = settings.MarshalToNative(length, out length2);
					WritePipe(stdInWrite, dataPtr, (uint)length2, settings.GetExtendedTimeout());
					Marshal.FreeHGlobal(dataPtr);
					WritePipe(stdInWrite, buffer, (uint)length, settings.GetExtendedTimeout());
					Marshal.FreeHGlobal(buffer);
					length = 0;
					buffer = settings.MarshalStringToNative(settings.GetHeaderHtml(), out length);
					length2 = 0;
					dataPtr = settings.MarshalToNative(length, out length2);
					WritePipe(stdInWrite, dataPtr, (uint)length2, settings.GetExtendedTimeout());
					Marshal.FreeHGlobal(dataPtr);
					WritePipe(stdInWrite, buffer, (uint)length, settings.GetExtendedTimeout());
					Marshal.FreeHGlobal(buffer);
					length = 0;
					buffer = settings.MarshalStringToNative(settings.GetFooterHtml(), out length);
					length2 = 0;
					dataPtr = settings.MarshalToNative(length, out length2);
					WritePipe(stdInWrite, dataPtr, (uint)length2, settings.GetExtendedTimeout());
					Marshal.FreeHGlobal(dataPtr);
					WritePipe(stdInWrite, buffer, (uint)length, settings.GetExtendedTimeout());
					Marshal.FreeHGlobal(buffer);
					length = 0;
					buffer = settings.MarshalStringToNative(settings.GetPassword(), out length);
					length2 = 0;
					dataPtr = settings.MarshalToNative(length, out length2);
					WritePipe(stdInWrite, dataPtr, (uint)length2, settings.GetExtendedTimeout());
					Marshal.FreeHGlobal(dataPtr);
					WritePipe(stdInWrite, buffer, (uint)length, settings.GetExtendedTimeout());
					Marshal.FreeHGlobal(buffer);
					length = 0;
					buffer = settings.MarshalStringToNative(settings.GetOutputFormatName(), out length);
					length2 = 0;
					dataPtr = settings.MarshalToNative(length, out length2);
					WritePipe(stdInWrite, dataPtr, (uint)length2, settings.GetExtendedTimeout());
					Marshal.FreeHGlobal(dataPtr);
					WritePipe(stdInWrite, buffer, (uint)length, settings.GetExtendedTimeout());
					Marshal.FreeHGlobal(buffer);
					length = 0;
					buffer = settings.MarshalStringToNative(settings.GetComment(), out length);
					length2 = 0;
					dataPtr = settings.MarshalToNative(length, out length2);
					WritePipe(stdInWrite, dataPtr, (uint)length2, settings.GetExtendedTimeout());
					Marshal.FreeHGlobal(dataPtr);
					WritePipe(stdInWrite, buffer, (uint)length, settings.GetExtendedTimeout());
					Marshal.FreeHGlobal(buffer);
					length = 0;
					buffer = settings.MarshalStringToNative(settings.GetCookiesText(), out length);
					length2 = 0;
					dataPtr = settings.MarshalToNative(length, out length2);
					WritePipe(stdInWrite, dataPtr, (uint)length2, settings.GetExtendedTimeout());
					Marshal.FreeHGlobal(dataPtr);
					WritePipe(stdInWrite, buffer, (uint)length, settings.GetExtendedTimeout());
					Marshal.FreeHGlobal(buffer);
					length = 0;
					buffer = settings.MarshalStringToNative(settings.GetHeadersText(), out length);
					length2 = 0;
					dataPtr = settings.MarshalToNative(length, out length2);
					WritePipe(stdInWrite, dataPtr, (uint)length2, settings.GetExtendedTimeout());
					Marshal.FreeHGlobal(dataPtr);
					WritePipe(stdInWrite, buffer, (uint)length, settings.GetExtendedTimeout());
					Marshal.FreeHGlobal(buffer);
					length = 0;
					buffer = settings.MarshalStringToNative(settings.GetFooterInfoText(), out length);
					length2 = 0;
					dataPtr = settings.MarshalToNative(length, out length2);
					WritePipe(stdInWrite, dataPtr, (uint)length2, settings.GetExtendedTimeout());
					Marshal.FreeHGlobal(dataPtr);
					WritePipe(stdInWrite, buffer, (uint)length, settings.GetExtendedTimeout());
					Marshal.FreeHGlobal(buffer);
					length = 0;
					buffer = settings.MarshalStringToNative(settings.GetPrintMessages(), out length);
					length2 = 0;
					dataPtr = settings.MarshalToNative(length, out length2);
					WritePipe(stdInWrite, dataPtr, (uint)length2, settings.GetExtendedTimeout());
					Marshal.FreeHGlobal(dataPtr);
					WritePipe(stdInWrite, buffer, (uint)length, settings.GetExtendedTimeout());
					Marshal.FreeHGlobal(buffer);
					length = 0;
					buffer = settings.MarshalStringToNative(settings.GetHeaderMessageText(), out length);
					length2 = 0;
					dataPtr = settings.MarshalToNative(length, out length2);
					WritePipe(stdInWrite, dataPtr, (uint)length2, settings.GetExtendedTimeout());
					Marshal.FreeHGlobal(dataPtr);
					WritePipe(stdInWrite, buffer, (uint)length, settings.GetExtendedTimeout());
					Marshal.FreeHGlobal(buffer);
					length = 0;
					buffer = settings.MarshalStringToNative(settings.GetFooterMessageText(), out length);
					length2 = 0;
					dataPtr = settings.MarshalToNative(length, out length2);
					WritePipe(stdInWrite, dataPtr, (uint)length2, settings.GetExtendedTimeout());
					Marshal.FreeHGlobal(dataPtr);
					WritePipe(stdInWrite, buffer, (uint)length, settings.GetExtendedTimeout());
					Marshal.FreeHGlobal(buffer);
					length = 0;
					buffer = settings.MarshalStringToNative(settings.GetAuthor(), out length);
					length2 = 0;
					dataPtr = settings.MarshalToNative(length, out length2);
					WritePipe(stdInWrite, dataPtr, (uint)length2, settings.GetExtendedTimeout());
					Marshal.FreeHGlobal(dataPtr);
					WritePipe(stdInWrite, buffer, (uint)length, settings.GetExtendedTimeout());
					Marshal.FreeHGlobal(buffer);
					length = 0;
					buffer = settings.MarshalStringToNative(settings.GetSubject(), out length);
					length2 = 0;
					dataPtr = settings.MarshalToNative(length, out length2);
					WritePipe(stdInWrite, dataPtr, (uint)length2, settings.GetExtendedTimeout());
					Marshal.FreeHGlobal(dataPtr);
					WritePipe(stdInWrite, buffer, (uint)length, settings.GetExtendedTimeout());
					Marshal.FreeHGlobal(buffer);
					length = 0;
					buffer = settings.MarshalStringToNative(settings.GetKeywords(), out length);
					length2 = 0;
					dataPtr = settings.MarshalToNative(length, out length2);
					WritePipe(stdInWrite, dataPtr, (uint)length2, settings.GetExtendedTimeout());
					Marshal.FreeHGlobal(dataPtr);
					WritePipe(stdInWrite, buffer, (uint)length, settings.GetExtendedTimeout());
					Marshal.FreeHGlobal(buffer);
					length = 0;
					// The encoded-query buffer is the last one and is freed in the finally block,
					// not here.
					buffer = settings.MarshalStringToNative(settings.GetEncodedQuery(), out length);
					length2 = 0;
					dataPtr = settings.MarshalToNative(length, out length2);
					WritePipe(stdInWrite, dataPtr, (uint)length2, settings.GetExtendedTimeout());
					Marshal.FreeHGlobal(dataPtr);
					WritePipe(stdInWrite, buffer, (uint)length, settings.GetExtendedTimeout());
				}
				catch (Exception ex)
				{
					// On a write failure or timeout the helper is killed and the output pipe is
					// closed. The finally block below still runs.
					errorMessage = string.Format(string.Format(StringResolver.Decode(-75733683), ex.Message));
					failed = true;
					NativeMethods2.CloseHandle(stdOutRead);
					stdOutRead = IntPtr.Zero;
					if (helperProcess != null)
					{
						try
						{
							helperProcess.Kill();
						} 
						catch 
						{
						}
						try
						{
							helperProcess.Close();
						} 
						catch
						{
						}
						helperProcess = null;
					}
					return;
				}
				finally
				{
					// Runs on both success and failure. Closing stdInWrite tells the helper that
					// no more input is coming, and the last string buffer is freed.
					Marshal.FreeHGlobal(buffer);
					buffer = IntPtr.Zero;
					NativeMethods2.CloseHandle(stdInWrite);
					stdInWrite = IntPtr.Zero;
				}
					
				// The reply opens with an OriginPair header, read as one fixed-size block.
				OriginPair origin = default(OriginPair);
				length = Marshal.SizeOf<OriginPair>(origin);
				buffer = IntPtr.Zero;
				try
				{
					buffer = Marshal.AllocHGlobal(length);
					ReadPipe(stdOutRead, buffer, (uint)length, settings.GetExtendedTimeout());
					origin = ConversionOptions.ReadNativeStruct(buffer);
				}
				catch (Exception ex)
				{
					errorMessage = string.Format(StringResolver.Decode(-75733657), ex.Message);
					failed = true;
					NativeMethods2.CloseHandle(stdOutRead);
					stdOutRead = IntPtr.Zero;
					if (helperProcess != null)
					{
						try
						{
							helperProcess.Kill();
						}
						catch
						{
						}
						try
						{
							helperProcess.Close();
						}
						catch
						{
						}
						helperProcess = null;
					}
					return;
				}
				finally
				{
					if (buffer != IntPtr.Zero)
					{
						Marshal.FreeHGlobal(buffer);
						buffer = IntPtr.Zero;
					}
				}

				// A header whose first field is not 221 is taken as an invalid reply and gets
				// errorCode 999.
				if (origin.OriginX != 221)
				{
					errorMessage = StringResolver.Decode(-75733739);
					errorCode = 999;
					failed = true;
					NativeMethods2.CloseHandle(stdOutRead);
					stdOutRead = IntPtr.Zero;
					if (helperProcess != null)
					{
						try
						{
							helperProcess.Kill();
						}
						catch
						{
						}
						try
						{
							helperProcess.Close();
						}
						catch
						{
						}
						helperProcess = null;
					}
				}

				else if (origin.OriginY > 0)
				{
					// A positive second field is a helper status code. For example, 3 picks
					// errorMessages[3], while 42 finds no entry and uses the fallback text.
					object message = errorMessages[origin.OriginY];
					errorMessage = string.Format(string.Format(StringResolver.Decode(-75734397), (message == null ? StringResolver.Decode(-75734353) : message)));
					errorCode = origin.OriginY;
					failed = true;
					NativeMethods2.CloseHandle(stdOutRead);
					stdOutRead = IntPtr.Zero;
					if (helperProcess != null)
					{
						try
						{
							helperProcess.Kill();
						}
						catch
						{
						}
						try
						{
							helperProcess.Close();
						}
						catch
						{
						}
						helperProcess = null;
					}
				}
				else
				{
					// A second header carries counts. Red is the number of images and Green the
					// number of files; a positive Blue signals that a layout section follows.
					ColorTriple _parse_data = default;
					length = Marshal.SizeOf<ColorTriple>(_parse_data);
					buffer = IntPtr.Zero;
					buffer = Marshal.AllocHGlobal(length);
					ReadPipe(stdOutRead, buffer, (uint)length, settings.GetExtendedTimeout());
					_parse_data = ConversionOptions.ReadNativeResult(buffer);												
					Marshal.FreeHGlobal(buffer);
					buffer = IntPtr.Zero;
					for (int i = 0; i < _parse_data.Red; i++)
					{
						// Each image is a SequenceHolder whose Length says how many bytes of image
						// data follow it.
						length = Marshal.SizeOf<SequenceHolder>(default(SequenceHolder));
						buffer = Marshal.AllocHGlobal(length);
						ReadPipe(stdOutRead, buffer, (uint)length, settings.GetExtendedTimeout());
						SequenceHolder sequence = (SequenceHolder)Marshal.PtrToStructure(buffer, typeof(SequenceHolder));
						Marshal.FreeHGlobal(buffer);
						buffer = IntPtr.Zero;
						length2 = (int)sequence.Length;
						MemoryStream imageStream = new MemoryStream();
						ReadPipe(stdOutRead, imageStream, (uint)length2, settings.GetExtendedTimeout());
						// The ImageHolder constructor gets false as its second argument only when
						// the output format name equals this resolved string.
						if (settings.GetOutputFormatName() == StringResolver.Decode(-75652869))
						{
							var img = new ImageHolder(imageStream, false);

							fileStreams.Add(img);
						}
						else
						{
							var img = new ImageHolder(imageStream);

							fileStreams.Add(img);
						}
					}

					for (int j = 0; j < _parse_data.Green; j++)
					{
						// A file record is, in order: a name string, a size struct and that many
						// bytes, a FileHeader, then two ints whose nonzero values become true.
						string name = ReadString();
						length = Marshal.SizeOf<SequenceHolder>(default(SequenceHolder));
						buffer = Marshal.AllocHGlobal(length);
						ReadPipe(stdOutRead, buffer, (uint)length, settings.GetExtendedTimeout());
						SequenceHolder sequence = (SequenceHolder)Marshal.PtrToStructure(buffer, typeof(SequenceHolder));
						Marshal.FreeHGlobal(buffer);
						buffer = IntPtr.Zero;
						length2 = (int)sequence.Length;
						MemoryStream fileStream = new MemoryStream();
						ReadPipe(stdOutRead, fileStream, (uint)length2, settings.GetExtendedTimeout());
						FileHeader patternSpec = ReadHeader();
						int firstFlag = ReadInt();
						int secondFlag = ReadInt();
						recordEntries.Add(new MemoryFileHandle(name, fileStream, MemoryFileHandle.BuildOutlineMetrics(patternSpec), firstFlag != 0, secondFlag != 0));
					}

					// Layout data is parsed only when scripting is enabled. When scripting is
					// disabled, any layout bytes the helper sends are left unread and the pipe is
					// simply closed.
					if (settings.IsJavascriptEnabled())
					{
						layout = new LayoutDocument();
						if (_parse_data.Blue > 0)
						{
							// A fixed preamble of three strings and eight ints, read in exactly
							// this order. Each setter consumes the next value from the pipe.
							layout.SetFirstText(ReadString());
							layout.SetThirdText(ReadString());
							layout.SetSecondText(ReadString());
							layout.SetWidthLimit(ReadInt());
							layout.SetHeightLimit(ReadInt());
							layout.SetPadding(ReadInt());
							layout.SetSpacing(ReadInt());
							layout.SetDepth(ReadInt());
							layout.SetLevel(ReadInt());
							layout.SetOffsetX(ReadInt());
							layout.SetOffsetY(ReadInt());

							// Every section below starts with an int count followed by that many
							// records. Sections must stay in this order, because each read simply
							// continues where the previous one stopped.
							uint glyphCount = (uint)ReadInt();
							for (int n = 0; n < glyphCount; n++)
							{
								Bounds3 bounds = ReadBounds();
								this.layout.AddGlyph(bounds.ToRectangle(), bounds.Tag);
							}

							uint entryCount = (uint)ReadInt();
							for (int n = 0; n < entryCount; n++)
							{
								string value = ReadString();
								try
								{
									// Unescaping and then re-escaping normalizes the text, so an
									// already escaped %20 is not turned into %2520. If either call
									// throws, value keeps what the last successful step produced.
									value = Uri.UnescapeDataString(value);
									value = Uri.EscapeUriString(value);
								}
								catch
								{
								}
								Bounds3 bounds = ReadBounds();

								this.layout.AddKeyedEntry(bounds.ToRectangle(), value, bounds.Tag);
							}

							// baseUrl, localPath and referrer are lowercased for the comparisons
							// below. htmlContent is only tested for length.
							string baseUrl = settings.GetBaseUrl() == null ? string.Empty : this.settings.GetBaseUrl();
							baseUrl = baseUrl.ToLower();
							string localPath = settings.GetLocalFilePath() == null ? string.Empty : this.settings.GetLocalFilePath();
							localPath = localPath.ToLower();
							string referrer = settings.GetReferrerUrl() == null ? string.Empty : this.settings.GetReferrerUrl();
							referrer = referrer.ToLower();
							string htmlContent = settings.GetHtmlContent() == null ? string.Empty : this.settings.GetHtmlContent();
							
							// For each link, linkBase is chosen first: the address that counts as
							// the current document.
							uint linkCount = (uint)ReadInt();
							for (int n = 0; n < linkCount; n++)
							{
								string link = ReadString();
								string linkBase = string.Empty;

								try
								{
									if (htmlContent.Length > 0)
									{
										if (!string.IsNullOrEmpty(baseUrl) && link.StartsWith(baseUrl))
										{
											link = link.Replace(baseUrl, referrer);
										}

										linkBase = referrer;
									}
									else if (localPath.Length > 0)
									{
										// For a local file, linkBase is the file's absolute URI,
										// and a non-empty referrer overrides it. A path that Uri
										// cannot parse leaves linkBase empty unless a referrer is
										// set.
										try
										{
											linkBase = new Uri(localPath).AbsoluteUri;
										}
										catch
										{
										}
										
										if (referrer.Length > 0)
										{
											linkBase = referrer;
										}
									}
									else
									{
										// Without HTML content or a local path, linkBase is the
										// referrer when set, otherwise the base URL.
										linkBase = referrer.Length > 0 ? referrer : baseUrl;
									}
								}
								catch (Exception ex)
								{
									// Logged, and linkBase falls back to the base URL.
									logger.LogError(ex, StringResolver.Decode(-75734349));
									
									linkBase = baseUrl;
								}

								Bounds3 bounds = ReadBounds();
								string anchor = link;
								
								// A hashIndex of 0 means the link is only an in-document anchor. A
								// positive value splits off a target part to compare with
								// linkBase. -1 means no separator was found.
								int hashIndex = anchor.IndexOf(StringResolver.Decode(-75684154));
								
								string linkTarget = link;
								
								if (hashIndex > 0)
								{
									linkTarget = link.Substring(0, hashIndex);
									
									if (localPath.Length > 0)
									{
										// For local files the target part is converted to an
										// absolute URI, built the same way as linkBase, so the two
										// compare equal.
										linkTarget = new Uri(linkTarget).AbsoluteUri;
									}
								}

								// The comparison ignores case. An internal link keeps the text
								// after the separator as its anchor; for example, a separator at
								// index 10 gives an anchor starting at index 11.
								if (hashIndex == 0 || hashIndex > 0 && linkTarget.ToLower() == linkBase.ToLower())
								{
									anchor = anchor.Substring(hashIndex + 1);
									try
									{
										anchor = Uri.EscapeUriString(anchor);
										link = Uri.EscapeUriString(link);
									}
									catch
									{
									}
									this.layout.AddLinkedEntry(bounds.ToRectangle(), link, anchor, bounds.Tag);
								}
								else if (!string.IsNullOrEmpty(link))
								{
									var region = new TextRegion3(bounds.ToRectangle(), link, bounds.Tag);

									this.layout.GetItems().Add(region);
								}
							}

							uint beforeCount = (uint)this.ReadInt();
							for (int n = 0; n < beforeCount; n++)
							{
								int flag = this.ReadInt();
								Bounds3 bounds = this.ReadBounds();
								// Before-shapes are kept only when their bounds are non-zero and Y
								// > 0. They are keyed by Y, and a flag of exactly 1 becomes true.
								if (!bounds.IsZero() && bounds.GetY() > 0)
								{
									this.layout.AddStyledShape((float)bounds.GetY(), Alignment4.Before, bounds.ToRectangle(), flag == 1);
								}
							}

							uint afterCount = (uint)this.ReadInt();
							for (int n = 0; n < afterCount; n++)
							{
								int flag = this.ReadInt();
								Bounds3 bounds = this.ReadBounds();
								if (!bounds.IsZero())
								{
									// After-shapes are keyed by their bottom edge and have no Y
									// test.
									this.layout.AddStyledShape((float)bounds.GetBottom(), Alignment4.After, bounds.ToRectangle(), flag == 1);
								}
							}

							uint boxCount = (uint)this.ReadInt();
							for (int n = 0; n < boxCount; n++)
							{
								int flag = this.ReadInt();
								Bounds3 bounds = this.ReadBounds();
								if (!bounds.IsZero())
								{
									this.layout.AddBoxShape(bounds.ToRectangle(), flag == 1);
								}
							}

							// Each style record carries two bounds. The first places the box and
							// the second becomes its style rectangle, so the order of the two
							// reads matters.
							uint styleCount = (uint)this.ReadInt();
							for (int n = 0; n < styleCount; n++)
							{
								Bounds3 bounds = this.ReadBounds();
								
								var style = new BoundsHolder3(ReadBounds().ToRectangle());

								var collection = new LayoutBox2();
								collection.SetStyle(style);
								collection.SetBounds(bounds.ToRectangle());
								this.layout.AddToLayout(collection);
							}

							// Clip records use the same two-bounds layout: placement first, clip
							// rectangle second.
							uint clipCount = (uint)this.ReadInt();
							for (int n = 0; n < clipCount; n++)
							{
								Bounds3 bounds = this.ReadBounds();
								
								var clip = new BoundsHolder(ReadBounds().ToRectangle());
								
								var info = new LayoutInfo2();
								info.SetClip(clip);
								info.SetBounds(bounds.ToRectangle());
								this.layout.AddToRenderer(info);
							}

							uint scriptCount = (uint)this.ReadInt();
							for (int n = 0; n < scriptCount; n++)
							{
								Bounds3 bounds = this.ReadBounds();
								// Empty script text is replaced by the custom CSS from the
								// settings. It is then cut to GetResolution characters when that
								// value is positive; with a limit of 100, a 250-character script
								// keeps its first 100.
								string script = ReadString().Trim();
								if (string.IsNullOrEmpty(script))
								{
									script = this.settings.GetCustomCss();
								}
								if (!string.IsNullOrEmpty(script))
								{
									int maxLength = this.settings.GetResolution();
									if (maxLength > 0 && script.Length > maxLength)
									{
										script = script.Substring(0, maxLength);
									}
									this.layout.AddGlyphEntry(bounds.ToRectangle(), script, bounds.Tag);
								}
							}

							uint recordCount = (uint)this.ReadInt();
							for (int n = 0; n < recordCount; n++) 
							{
								// Each record is read as a name, bounds, then tag, content, scheme
								// and language strings.
								string name = ReadString();
								Bounds3 bounds = ReadBounds();
								string tag = ReadString();
								string content = ReadString();
								string scheme = ReadString();
								string language = ReadString();
								this.layout.AddRecord(name, bounds.ToRectangle(), tag, content, scheme, language, bounds.Tag);
							}

							uint rectCount = (uint)this.ReadInt();
							for (int n = 0; n < rectCount; n++)
							{
								Bounds3 bounds = ReadBounds();
								// Inflate grows each rectangle by 1 on every side, so X 10, Y 20,
								// 30 by 40 becomes X 9, Y 19, 32 by 42.
								this.layout.AddRect(System.Drawing.Rectangle.Inflate(bounds.ToRectangle(), 1, 1));
							}
							
							// The document name is the last item of the layout section and is set
							// only when that section was present.
							documentName = ReadString();
						}
					}
					
					// On success the helper is closed but not killed, and the reference is
					// cleared.
					NativeMethods2.CloseHandle(stdOutRead);
					stdOutRead = IntPtr.Zero;
					try
					{
						helperProcess.Close();
					}
					catch
					{
					}
					helperProcess = null;
				}
			}
		}
		catch (Exception ex)
		{
			// Disposes whatever images and files were already collected and replaces those entries
			// with null, so the lists keep their length. ReleaseResources then kills the helper
			// and closes any handles that are still set.
			logger.LogError(ex, StringResolver.Decode(-75734424));
			errorMessage = string.Format(StringResolver.Decode(-75734410), ex.Message);
			failed = true;
			int k;
			for (k = 0; k < fileStreams.Count; k++)
			{
				if (fileStreams[k] != null)
				{
					// Entries that are not an ImageHolder are disposed as System.Drawing.Image.
					if (fileStreams[k] is ImageHolder)
						(fileStreams[k] as ImageHolder).Dispose();
					else
						(fileStreams[k] as System.Drawing.Image).Dispose();
					fileStreams[k] = null;
				}
			}

			for (k = 0; k < recordEntries.Count; k++)
			{
				if (recordEntries[k] != null)
				{
					if (recordEntries[k] is MemoryFileHandle)
						(recordEntries[k] as MemoryFileHandle).Dispose();
					recordEntries[k] = null;
				}
			}

			try
			{ 
				ReleaseResources(); 
			} 
			catch 
			{
			}
		}
	}

	/// <summary>
	/// Reads four bytes through the shared buffer field, so an interrupted read leaves that memory
	/// for ReleaseResources to free. Marshal.ReadInt32 interprets the bytes in native byte order.
	/// </summary>
	private int ReadInt()
	{
		uint size = (uint)Marshal.SizeOf(typeof(int));
		buffer = Marshal.AllocHGlobal((int)size);
		ReadPipe(stdOutRead, buffer, size, settings.GetExtendedTimeout());
		int result = Marshal.ReadInt32(buffer);
		Marshal.FreeHGlobal(buffer);
		buffer = IntPtr.Zero;
		return result;
	}

	/// <summary>
	/// Reads five ints in the order X, Y, Width, Height, Tag: twenty bytes in total.
	/// </summary>
	private Bounds3 ReadBounds()
	{
		Bounds3 result;
		result.X = ReadInt();
		result.Y = ReadInt();
		result.Width = ReadInt();
		result.Height = ReadInt();
		result.Tag = ReadInt();
		return result;
	}

	/// <summary>
	/// An int length prefix tells how many bytes to read. The bytes are decoded by a StreamReader
	/// with its default encoding.
	/// </summary>
	private string ReadString()
	{
		uint size = (uint)ReadInt();
		MemoryStream memoryStream = new MemoryStream();
		ReadPipe(stdOutRead, memoryStream, size, settings.GetExtendedTimeout());
		return new StreamReader(memoryStream).ReadToEnd();
	}

	/// <summary>
	/// The int prefix decides how many bytes are read. Those bytes are then marshaled into a
	/// FileHeader.
	/// </summary>
	private FileHeader ReadHeader()
	{
		uint size = (uint)ReadInt();
		buffer = Marshal.AllocHGlobal((int)size);
		ReadPipe(stdOutRead, buffer, size, settings.GetExtendedTimeout());
		FileHeader result =  (FileHeader)Marshal.PtrToStructure(buffer, typeof(FileHeader));
		Marshal.FreeHGlobal(buffer);
		buffer = IntPtr.Zero;
		return result;	
	}

	public byte[] GetPayload()
	{
		return payload;
	}

	public LayoutDocument GetLayout()
	{
		return layout;
	}

	public string GetDocumentName()
	{
		return documentName;
	}

	public Process GetHelperProcess()
	{
		return helperProcess;
	}

	public void SetHelperProcess(Process process)
	{
		helperProcess = process;
	}

	private sealed partial class StreamCopier
	{
		/// <summary>
		/// Carries one read for ReadPipe's worker thread: the pipe, a destination that is either a
		/// native buffer or a MemoryStream, and the byte count.
		/// </summary>
		private IntPtr pipeHandle = IntPtr.Zero;

		private IntPtr targetBuffer = IntPtr.Zero;

		private MemoryStream targetStream;

		private string error = null;

		private uint length;

		private bool failed = false;

		/// <summary>
		/// Despite its name, hEvent is the destination native buffer; it is stored in targetBuffer.
		/// </summary>
		public StreamCopier(IntPtr hPipeRead, IntPtr hEvent, uint lengthr)
		{
			pipeHandle = IntPtr.Zero;
			targetBuffer = IntPtr.Zero;
			pipeHandle = hPipeRead;
			targetBuffer = hEvent;
			length = lengthr;
		}

		/// <summary>
		/// The stream form leaves targetBuffer at zero and fills targetStream instead.
		/// </summary>
		public StreamCopier(IntPtr hPipeRead, MemoryStream memoryStream2, uint lengthr)
		{
			pipeHandle = IntPtr.Zero;
			targetBuffer = IntPtr.Zero;
			pipeHandle = hPipeRead;
			targetStream = memoryStream2;
			length = lengthr;
		}
	}

	private sealed partial class MemoryPatcher
	{
		/// <summary>
		/// Carries one write for WritePipe's worker thread: the pipe, the native source buffer and
		/// the byte count. failed and error hold the outcome.
		/// </summary>
		private bool failed = false;

		private IntPtr pipeHandle = IntPtr.Zero;

		private IntPtr sourceBuffer = IntPtr.Zero;

		private string error = null;

		private uint length;

		/// <summary>
		/// lpBytesWritten is the source buffer whose contents are written.
		/// </summary>
		public MemoryPatcher(IntPtr hPipeWrite, IntPtr lpBytesWritten, uint lengthw)
		{
			pipeHandle = hPipeWrite;
			sourceBuffer = lpBytesWritten;
			length = lengthw;
		}
	}

	/// <summary>
	/// Runs patcher.Run on a new thread and waits up to read_timeout milliseconds. On timeout it
	/// attempts Thread.Abort, ignoring any error, and throws. A transfer that finished but failed
	/// also throws, with the patcher's error text. Casting uint.MaxValue to int gives -1, which
	/// Join treats as an infinite wait.
	/// </summary>
	private void WritePipe(IntPtr hPipeWrite, IntPtr lpbyteswritten, uint lengthw, uint read_timeout)
	{
		MemoryPatcher patcher = new MemoryPatcher(hPipeWrite, lpbyteswritten, lengthw);
		Thread thread = new Thread(patcher.Run);
		thread.Start();
		if (!thread.Join((int)read_timeout))
		{
			try
			{
				thread.Abort();
			}
			catch
			{
			}
				
			throw new Exception(StringResolver.Decode(-75734049));
		}
		if (patcher.HasFailed())
		{
			throw new Exception(string.Format(StringResolver.Decode(-75732497), patcher.GetError()));
		}
	}

	/// <summary>
	/// Same thread, timeout and error handling as WritePipe, using a StreamCopier that reads into a
	/// native buffer.
	/// </summary>
	private void ReadPipe(IntPtr hPipeRead, IntPtr hEvent, uint lengthr, uint read_timeout)
	{
		StreamCopier copier = new StreamCopier(hPipeRead, hEvent, lengthr);
		Thread thread = new Thread(copier.Run);
		thread.Start();
		if (!thread.Join((int)read_timeout))
		{
			try
			{
				thread.Abort();
			}
			catch
			{
			}
			throw new Exception(StringResolver.Decode(-75734512));
		}
		if (copier.HasFailed())
		{
			throw new Exception(string.Format(StringResolver.Decode(-75734468), copier.GetError()));
		}
	}

	/// <summary>
	/// Overload that reads into a MemoryStream, used for image data, file data and strings.
	/// </summary>
	private void ReadPipe(IntPtr hPipeRead, MemoryStream memoryStream2, uint lengthr, uint read_timeout)
	{
		StreamCopier copier = new StreamCopier(hPipeRead, memoryStream2, lengthr);
		Thread thread = new Thread(copier.Run);
		thread.Start();
		if (!thread.Join((int)read_timeout))
		{
			try
			{
				thread.Abort();
			}
			catch
			{
			}
			throw new Exception(StringResolver.Decode(-75734512));
		}
		if (copier.HasFailed())
		{
			throw new Exception(string.Format(StringResolver.Decode(-75734468), copier.GetError()));
		}
	}

	public ConversionOptions GetSettings()
	{
		return settings;
	}

	public bool HasFailed()
	{
		return failed;
	}

	public string GetLastError()
	{
		return errorMessage;
	}

	public int GetErrorCode()
	{
		return errorCode;
	}

	public ArrayList GetFileStreams()
	{
		return fileStreams;
	}

	public ArrayList GetRecordEntries()
	{
		return recordEntries;
	}

	/// <summary>
	/// The logger is recreated from the new factory, so later messages go through it.
	/// </summary>
	public void SetLoggerFactory(ILoggerFactory factory)
	{
		loggerFactory = factory ?? new LoggerFactory();
		
		logger = loggerFactory.CreateLogger<PackageLoader>();
	}
}
