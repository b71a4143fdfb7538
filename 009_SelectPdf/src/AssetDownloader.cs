/*
 * Locates a bundled tool folder beside the entry or executing assembly, then fetches a URL or
 * inline encoded content through RunFetch, either as raw bytes or as an Image. Both fetch methods
 * share the same sequence: check the target, locate the tool, confirm the tool file exists, run
 * RunFetch on a worker thread that the caller joins, then rethrow any captured failure on the
 * calling thread. Shared instance state (tool path, operationName, fetch state, flags) is set here
 * and read back through getters. ReadResult resets that state and refills it from a JSON result
 * file, and DeleteDirectory removes temporary folders with retries.
 */
using System;
using System.IO;
using System.Drawing;
using System.Reflection;
using System.Threading;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;
using Newtonsoft.Json.Linq;

internal sealed partial class AssetDownloader
{
    /// <summary>
    /// Runs only while GetToolPath() is empty, so the first successful call fixes the path for
    /// later calls. On Windows it tries the entry assembly's folder first and then the executing
    /// assembly's folder. On other platforms it sets a formatted path directly and leaves
    /// toolNotFound unchanged.
    /// </summary>
    private void LocateTool(string toolFolder)
    {
        var toolPath = default(string);
        var entryAssembly = default(Assembly);
        if (string.IsNullOrEmpty(GetToolPath()))
        {
            if (Environment.OSVersion.Platform == PlatformID.Win32NT)
            {
                try
                {
                    toolPath = string.Empty;
                    // GetEntryAssembly can return null, for example when the process was not
                    // started from a managed executable, so toolPath stays empty and the
                    // executing-assembly branch is used.
                    entryAssembly = Assembly.GetEntryAssembly();
                    if (entryAssembly != null)
                    {
                        // EscapedCodeBase is parsed as a Uri so that LocalPath turns a file URI
                        // into a file-system path before its directory is taken.
                        var codeBase = new Uri(entryAssembly.EscapedCodeBase);
                        toolPath = Path.Combine(Path.GetDirectoryName(codeBase.LocalPath), toolFolder);
                        PathHelper.Normalize(pathContext, toolPath);
                    }
                    if (!string.IsNullOrEmpty(toolPath) && PathHelper.DirectoryExists(toolPath))
                    {
                        SetToolPath(toolPath);
                    }
                    else
                    {
                        var codeBase = new Uri(Assembly.GetExecutingAssembly().EscapedCodeBase);
                        toolPath = Path.Combine(Path.GetDirectoryName(codeBase.LocalPath), toolFolder);
                        PathHelper.Normalize(pathContext, toolPath);
                        if (PathHelper.DirectoryExists(toolPath))
                        {
                            SetToolPath(toolPath);
                        }
                        else
                        {
                            // When neither candidate folder exists, a formatted fallback path is
                            // stored and toolNotFound is set.
                            SetToolPath(string.Format(StringTable.Get(1344754236), toolFolder));
                            toolNotFound = true;
                        }
                    }
                }
                catch (Exception ex)
                {
                    // Any failure while probing, such as a malformed code base, is only traced and
                    // then handled like a missing folder.
                    Trace.WriteLine(StringTable.Get(1344755611) + ex.Message);
                    SetToolPath(string.Format(StringTable.Get(1344754236), toolFolder));
                    toolNotFound = true;
                }
            }
            else
            {
                SetToolPath(string.Format(StringTable.Get(1344755662), toolFolder));
            }
        }
    }
    private byte[] FetchBytes(string url, string filePath, string encodedContent, bool useContent, out FetchState state, out string log)
    {
        string target = url;
        string path = filePath;
        string content = encodedContent;
        bool fromContent = useContent;
        // For URL fetches, UriBuilder rejects strings it cannot parse and adds a default scheme to
        // bare host names. The normalized URI string is what RunFetch receives.
        if (!fromContent)
        {
            var builder = new UriBuilder(target);
            // With blockLocalFiles set, file-scheme targets are refused before any tool lookup or
            // thread is started.
            if (blockLocalFiles && builder.Uri.IsFile)
            {
                throw new Exception(StringTable.Get(1344754348));
            }
            target = builder.Uri.ToString();
        }
        operationName = StringTable.Get(1344704058);
        LocateTool(StringTable.Get(1344755673));
        // The fetch cannot run without this file inside the located tool folder, so a missing file
        // fails early with a readable message.
        if (!PathHelper.FileExists(Path.Combine(PathHelper.Normalize(GetToolPath()), StringTable.Get(1344755707))))
        {
            var message = GetMissingToolMessage(StringTable.Get(1344755673));
            Trace.TraceError(message);
            throw new Exception(message);
        }
        Trace.WriteLine(StringTable.Get(1344755715) + (target ?? StringTable.Get(1344755746)) + StringTable.Get(1344755773) + fromContent.ToString());
        byte[] result = default(byte[]);
        bool isRemoteError = false;
        string errorMessage = null;
        string details = null;
        // The worker catches every exception and copies only its message and whether it was a
        // RemoteFetchException into captured locals. An unhandled exception on a separate thread
        // would end the process, so the caller rethrows instead.
        var worker = new Thread(() =>
        {
            try
            {
                Stream fileStream;
                Stream contentStream;
                // The inline content is decoded to bytes and wrapped in a memory stream. A file
                // stream is opened only when a path was given, and only in content mode.
                if (fromContent)
                {
                    contentStream = new MemoryStream(ByteDecoder.ToBytes(content));
                    if (!string.IsNullOrEmpty(path))
                    {
                        fileStream = new FileStream(path, FileMode.Open);
                    }
                    else
                    {
                        fileStream = null;
                    }
                }
                else
                {
                    contentStream = null;
                    fileStream = null;
                }
                try
                {
                    // details is passed by reference, so anything RunFetch wrote to it before
                    // failing is still visible to the error handling below.
                    result = RunFetch(target, contentStream, fileStream, out details);
                }
                finally
                {
                    if (contentStream != null)
                    {
                        contentStream.Close();
                    }
                    if (fileStream != null)
                    {
                        fileStream.Close();
                    }
                }
            }
            catch (Exception exc)
            {
                errorMessage = exc.Message;
                isRemoteError = exc is RemoteFetchException;
            }
        });
        if (Environment.OSVersion.Platform == PlatformID.Win32NT)
        {
            // Apartment state must be set before Start, so it is applied here. On non-Windows
            // platforms the thread keeps the default apartment state.
            worker.SetApartmentState(ApartmentState.STA);
        }
        worker.Start();
        // Join blocks the caller until the worker ends, so the method stays synchronous and
        // result, errorMessage and details are complete when read.
        worker.Join();
        if (errorMessage != null)
        {
            Trace.WriteLine(StringTable.Get(1344755776) + errorMessage);
            if (details != null)
            {
                Trace.WriteLine(StringTable.Get(1344755825) + details);
            }
            // Remote failures are rethrown as RemoteFetchException so callers can still tell them
            // apart. Only the message is carried over.
            if (isRemoteError)
            {
                throw new RemoteFetchException(errorMessage);
            }
            if (!string.IsNullOrEmpty(details))
            {
                // Other failures get the details text appended to their message, but only when
                // details is non-empty.
                errorMessage = errorMessage + StringTable.Get(1344684818) + details;
            }
            throw new Exception(errorMessage);
        }
        // When KeepsState is false, the stored state is cleared before it is read into the out
        // parameter.
        if (!KeepsState())
        {
            SetState(null);
        }
        state = GetState();
        log = GetLog();
        return result;
    }
    private Image FetchImage(string url, string context, string encodedContent, bool useContent)
    {
        string target = url;
        string fetchContext = context;
        string content = encodedContent;
        bool fromContent = useContent;
        if (!fromContent)
        {
            var builder = new UriBuilder(target);
            if (blockLocalFiles && builder.Uri.IsFile)
            {
                throw new Exception(StringTable.Get(1344754348));
            }
            target = builder.Uri.ToString();
        }
        else
        {
            // In content mode the content itself is tested as a URI when local files are blocked.
            // A file URI throws, while content that is not a URI raises UriFormatException, is
            // ignored, and is allowed through.
            if (blockLocalFiles && !string.IsNullOrEmpty(content))
            {
                try
                {
                    var builder = new UriBuilder(content);
                    if (builder.Uri.IsFile)
                    {
                        // This exception is not a UriFormatException, so the empty catch below
                        // does not swallow it.
                        throw new Exception(StringTable.Get(1344754348));
                    }
                }
                catch (UriFormatException)
                {
                }
            }
        }
        operationName = StringTable.Get(1344716845);
        LocateTool(StringTable.Get(1344755673));
        if (!PathHelper.FileExists(Path.Combine(PathHelper.Normalize(GetToolPath()), StringTable.Get(1344755707))))
        {
            var message = GetMissingToolMessage(StringTable.Get(1344755673));
            Trace.TraceError(message);
            throw new Exception(message);
        }
        Trace.WriteLine(StringTable.Get(1344755865) + (target ?? StringTable.Get(1344755746)));
        Image image = null;
        bool isRemoteError = false;
        string errorMessage = null;
        // Mirrors the byte fetch but passes the context string instead of a file stream and does
        // not collect details.
        var worker = new Thread(() =>
        {
            try
            {
                var contentStream = fromContent ? new MemoryStream(ByteDecoder.ToBytes(content)) : null;
                try
                {
                    image = RunFetch(target, fetchContext, contentStream);
                }
                finally
                {
                    if (contentStream != null)
                    {
                        contentStream.Close();
                    }
                }
            }
            catch (Exception exc)
            {
                errorMessage = exc.Message;
                isRemoteError = exc is RemoteFetchException;
            }
        });
        if (Environment.OSVersion.Platform == PlatformID.Win32NT)
        {
            worker.SetApartmentState(ApartmentState.STA);
        }
        worker.Start();
        worker.Join();
        if (errorMessage != null)
        {
            Trace.WriteLine(StringTable.Get(1344755895) + errorMessage);
            if (isRemoteError)
            {
                throw new RemoteFetchException(errorMessage);
            }
            throw new Exception(errorMessage);
        }
        return image;
    }
    /// <summary>
    /// Makes at most 10 attempts and sleeps 100 ms before each one, the first included. A
    /// successful delete therefore costs at least 100 ms, and a delete that never succeeds gives up
    /// after about one second without throwing.
    /// </summary>
    private void DeleteDirectory(string directory)
    {
        bool retry = true;
        int attempt = 0;
        while (retry && attempt < 10)
        {
            Thread.Sleep(100);
            attempt += 1;
            try
            {
                if (Directory.Exists(directory))
                {
                    // The recursive delete removes files and subfolders. An absent directory
                    // counts as success, so the loop ends.
                    Directory.Delete(directory, true);
                }
                retry = false;
            }
            catch (Exception exc)
            {
                Trace.WriteLine(StringTable.Get(1344755995) + attempt.ToString() + StringTable.Get(1344756027) + exc.Message + StringTable.Get(1344672830));
                retry = true;
            }
        }
    }
    /// <summary>
    /// Every field is reset first, so each early return below leaves empty defaults rather than
    /// values from an earlier run.
    /// </summary>
    private void ReadResult(string resultFile, int exitCode)
    {
        SetMessage(string.Empty);
        SetState(new FetchState());
        SetFirstFlag(false);
        SetSecondFlag(false);
        SetExtraValue(0);
        SetProgress(null);
        if (!File.Exists(resultFile))
        {
            // A missing result file is an error only when the exit code is non-zero. Exit code 0
            // with no file returns quietly.
            if (exitCode != 0)
            {
                throw new Exception(StringTable.Get(1344757730) + exitCode.ToString() + StringTable.Get(1344749611));
            }
            return;
        }
        string json = ByteDecoder.ToText(File.ReadAllBytes(resultFile));
        if (string.IsNullOrEmpty(json) || json.Trim().Length == 0)
        {
            return;
        }
        JObject root;
        try
        {
            // Malformed JSON is traced and ignored rather than thrown, which leaves the reset
            // defaults in place.
            root = JObject.Parse(json);
        }
        catch (Exception exc)
        {
            Trace.WriteLine(StringTable.Get(1344749634) + exc.Message);
            return;
        }
        // A non-empty error value still lets ApplyResult process the root before the error is
        // thrown.
        string error = root.Value<string>(StringTable.Get(1344749670));
        if (!string.IsNullOrEmpty(error))
        {
            ApplyResult(root);
            throw new Exception(error);
        }
        var pageInfo = root.Value<JObject>(StringTable.Get(1344749682));
        if (pageInfo != null)
        {
            GetState().SetContentWidth(pageInfo.Value<int>(StringTable.Get(1344749698)));
            GetState().SetContentHeight(pageInfo.Value<int>(StringTable.Get(1344749719)));
            // The content height is clamped when LimitsHeight holds. For example, 5000 with
            // maxSize.Height 3000 becomes 3000, while the width is never clamped.
            if (LimitsHeight() && GetState().GetContentHeight() > maxSize.Height)
            {
                GetState().SetContentHeight(maxSize.Height);
            }
            // View dimensions are read as doubles and truncated by the cast, so 1024.7 becomes
            // 1024.
            GetState().SetViewWidth((int)pageInfo.Value<double>(StringTable.Get(1344756318)));
            GetState().SetViewHeight((int)pageInfo.Value<double>(StringTable.Get(1344756333)));
            GetState().SetFirstText(pageInfo.Value<string>(StringTable.Get(1344749755)) ?? string.Empty);
            GetState().SetSecondText(pageInfo.Value<string>(StringTable.Get(1344749768)) ?? string.Empty);
            GetState().SetThirdText(pageInfo.Value<string>(StringTable.Get(1344749783)) ?? string.Empty);
            GetState().SetNumber(pageInfo.Value<double>(StringTable.Get(1344749817)));
            // Missing or null flag values default to false through the nullable read.
            SetFirstFlag(pageInfo.Value<bool?>(StringTable.Get(1344756514)) ?? false);
            SetSecondFlag(pageInfo.Value<bool?>(StringTable.Get(1344756555)) ?? false);
            // The extra value is read only when UsesExtraValue is true and otherwise stays 0. A
            // missing value also gives 0.
            SetExtraValue(UsesExtraValue() ? (pageInfo.Value<double?>(StringTable.Get(1344749839)) ?? 0) : 0);
            ApplyPageInfo(pageInfo);
        }
        // The item array is optional and is applied only when present. ApplyResult then always
        // runs last on the successful path.
        var items = root.Value<JArray>(StringTable.Get(1344749841));
        if (items != null)
        {
            ApplyItems(items);
        }
        ApplyResult(root);
    }
}
