/*
 * Turns a web address or an HTML string into PDF bytes or an image by finding the browser
 * executable and running the conversion on a separate thread that the caller waits on. GetPdf and
 * GetImage share one sequence: screen the source, resolve the executable with LoadPhantomJSPath,
 * confirm a companion file sits beside it, reset the request state, then start and join the worker
 * and turn any recorded error into an exception. CheckDefaultArgs resets the instance's page
 * settings and refills them from a JSON result file. DeleteDirectory removes a temporary folder,
 * retrying for a short time.
 */
#define TRACE

using System;
using System.IO;
using System.Reflection;
using System.Diagnostics;
using System.Threading;
using Newtonsoft.Json.Linq;

internal sealed partial class SettingsLoader
{

    #region private methods

    private void LoadPhantomJSPath(string exeName)
    {
        // The search runs only while no path is set, so once a path is stored, later calls keep
        // it.
        if (string.IsNullOrEmpty(this.GetPhantomJsPath()))
        {
            if (Environment.OSVersion.Platform == PlatformID.Win32NT)
            {
                try
                {
                    string path = string.Empty;
                    Assembly currentAssembly = null;
                    // The entry assembly can be null when the process was not started from a
                    // managed executable, so that case falls through to the executing assembly
                    // below.
                    currentAssembly = Assembly.GetEntryAssembly();
                    if (currentAssembly != null)
                    {
                        // EscapedCodeBase is a file URI; LocalPath turns it into a disk path so
                        // its folder can be combined with the executable name.
                        Uri uri = new Uri(currentAssembly.EscapedCodeBase);
                        string calculatedPath = Path.Combine(Path.GetDirectoryName(uri.LocalPath), exeName);
                        path = calculatedPath;
                        PathHelper.AddAssemblyEmbeddedPath(mPhantomJsExePath, path);
                    }
                    if (!string.IsNullOrEmpty(path) && PathHelper.FileExists(path))
                    {
                        this.SetPhantomJsExePath(path);
                    }
                    else
                    {
                        Uri uri = new Uri(Assembly.GetExecutingAssembly().EscapedCodeBase);
                        path = Path.Combine(Path.GetDirectoryName(uri.LocalPath), exeName);
                        PathHelper.AddAssemblyEmbeddedPath(mPhantomJsExePath, path);
                        if (PathHelper.FileExists(path))
                        {
                            this.SetPhantomJsExePath(path);
                        }
                        else
                        {
                            // When neither assembly folder holds the executable, a formatted
                            // fallback path is stored and the binaries are flagged as missing.
                            this.SetPhantomJsExePath(string.Format(StringTable.Get(-1976346996), exeName));
                            mBinariesMissing = true;
                        }
                    }
                }
                catch (Exception ex)
                {
                    Trace.WriteLine(@"ERROR finding PhantomJS binaries: " + ex.Message);
                    this.SetPhantomJsExePath(string.Format(StringTable.Get(-1976346996), exeName));
                    mBinariesMissing = true;
                }
            }
            else
            {
                // On platforms other than Windows the fallback path is used directly, and the
                // missing flag is not set.
                this.SetPhantomJsExePath(string.Format(StringTable.Get(-1976347062), exeName));
            }
        }
    }

    private byte[] GetPdf(string source, string cssContent, string baseUrl, bool isHtml, out RequestOptions options, out string displayWidth)
    {
        RequestState state = new RequestState();
        state.Owner = this;
        state.Source = source;
        state.CssContent = cssContent;
        state.BaseUrl = baseUrl;
        state.IsHtml = isHtml;

        if (!state.IsHtml)
        {
            UriBuilder b = new UriBuilder(state.Source);

            if (mDisallowLocalFiles && b.Uri.IsFile)
            {
                throw new System.Exception("Local file conversion is disabled in this instance of Html to Pdf for.NET. Please contact your system administrator if you are seeing this message in error.");
            }

            state.Source = b.Uri.ToString();
        }
        else if (mDisallowLocalFiles && !string.IsNullOrEmpty(state.BaseUrl))
        {
            try
            {
                UriBuilder baseBuilder = new UriBuilder(state.BaseUrl);
                if (baseBuilder.Uri.IsFile)
                {
                    throw new System.Exception("Local file conversion is disabled in this instance of Html to Pdf for.NET. Please contact your system administrator if you are seeing this message in error.");
                }
            }
            catch (UriFormatException)
            {
            }
        }


        convertedDocInitialText = "";
        LoadPhantomJSPath(StringTable.Get(-1976347149));
        // The executable's folder must also hold a second required file; if it does not, the
        // conversion stops before any thread is started.
        if (!PathHelper.Exists(System.IO.Path.Combine(PathHelper.GetDirectory(GetPhantomJsPath()), StringTable.Get(-1976347179))))
        {
            string diskErr = GetFileNotFoundMessage(StringTable.Get(-1976347149));
            Trace.TraceError(diskErr);
            throw new System.Exception(diskErr);
        }

        Trace.WriteLine("HtmlRequestURL Is " + (state.Source ?? "BLANK") + "UseExternalJavaScript Is " + state.IsHtml.ToString());

        // These results are reset before the worker starts, so anything left in them afterwards
        // comes from this run.
        state.PdfBytes = null;
        state.IsForbiddenDomainError = false;
        state.ConversionError = null;
        state.ConversionError2 = null;
        // start conversion
        Thread t = new Thread(state.Run);
        // On Windows the worker runs in a single-threaded apartment; elsewhere the default
        // apartment is kept.
        if (System.Environment.OSVersion.Platform == PlatformID.Win32NT) //not for mac
            t.SetApartmentState(ApartmentState.STA);
        t.Start();
        // Join blocks until the worker finishes, so the whole conversion is synchronous for the
        // caller.
        t.Join();

        if (state.ConversionError != null)
        {
            Trace.WriteLine("Error While Converting: " + state.ConversionError);
            if (state.ConversionError2 != null)
            {
                Trace.WriteLine("Error 2: " + state.ConversionError2);
            }
            // A forbidden-domain failure is raised as ServerException so callers can tell it apart
            // from an ordinary conversion error.
            if (state.IsForbiddenDomainError)
            {
                throw new ServerException(state.ConversionError);
            }
            else
            {
                if (!String.IsNullOrEmpty(state.ConversionError2))
                {
                    // Both messages are kept in one text, so "A" and "B" become "A <br/> B".
                    state.ConversionError = state.ConversionError + " <br/> " + state.ConversionError2;
                }
                throw new System.Exception(state.ConversionError);
            }
        }

        if (!IsOutlineEnabled())
        {
            // Without outlines the stored options are cleared, so the options returned below come
            // from GetRequestOptions after that reset.
            SetRequestOptions(null);
        }

        options = GetRequestOptions();
        displayWidth = GetUsedDisplayWidth();
        return state.PdfBytes;

    }

    private System.Drawing.Image GetImage(string source, string cssContent, string baseUrl, bool isHtml)
    {
        ImageRequestState state = new ImageRequestState();
        state.Owner = this;
        state.Source = source;
        state.CssContent = cssContent;
        state.BaseUrl = baseUrl;
        state.IsHtml = isHtml;

        if (!state.IsHtml)
        {
            UriBuilder b = new UriBuilder(state.Source);

            if (mDisallowLocalFiles && b.Uri.IsFile)
            {
                throw new System.Exception("Local file conversion is disabled in this instance of Html to Pdf for.NET. Please contact your system administrator if you are seeing this message in error.");
            }

            state.Source = b.Uri.ToString();
        }
        else if (mDisallowLocalFiles && !string.IsNullOrEmpty(state.BaseUrl))
        {
            try
            {
                UriBuilder baseBuilder = new UriBuilder(state.BaseUrl);
                if (baseBuilder.Uri.IsFile)
                {
                    throw new System.Exception("Local file conversion is disabled in this instance of Html to Pdf for.NET. Please contact your system administrator if you are seeing this message in error.");
                }
            }
            catch (UriFormatException)
            {
            }
        }

        // Unlike the PDF path, which clears this text, the image path gives it a value from the
        // string table.
        convertedDocInitialText = StringTable.Get(-1976347333);
        LoadPhantomJSPath(StringTable.Get(-1976347149));
        if (!PathHelper.Exists(System.IO.Path.Combine(PathHelper.GetDirectory(GetPhantomJsPath()), StringTable.Get(-1976347179))))
        {
            string diskErr = GetFileNotFoundMessage(StringTable.Get(-1976347149));
            Trace.TraceError(diskErr);
            throw new System.Exception(diskErr);
        }

        Trace.WriteLine(StringTable.Get(-1976347359) + (state.Source ?? "BLANK"));

        state.Image = null;
        state.IsForbiddenDomainError = false;
        state.ConversionError = null;
        // start conversion
        Thread t = new Thread(state.Run);
        if (System.Environment.OSVersion.Platform == PlatformID.Win32NT) //not for mac
            t.SetApartmentState(ApartmentState.STA);
        t.Start();
        t.Join();

        // The image path records only one error message, so nothing else is joined onto it.
        if (state.ConversionError != null)
        {
            Trace.WriteLine(StringTable.Get(-1976347401) + state.ConversionError);
            if (state.IsForbiddenDomainError)
            {
                throw new ServerException(state.ConversionError);
            }
            throw new System.Exception(state.ConversionError);
        }

        return state.Image;
    }

    // attempt to delete 10 times by 100 millisecond. if unsuccessful, then just exit gracefully ~( 1 second)
    private void DeleteDirectory(string path)
    {
        bool needToDelete = true;
        int count = 0;
        while (needToDelete && count < 10)
        {
            // The wait comes before every attempt, the first included, so even a successful delete
            // takes at least 100 ms; after ten failures the method returns without throwing.
            Thread.Sleep(100);
            count++;
            try
            {
                if (Directory.Exists(path))
                {
                    Directory.Delete(path, true);
                }
                // A missing directory also counts as success, so a folder already gone ends the
                // loop at once.
                needToDelete = false; // assume success if no exception
            }
            catch (System.Exception ex)
            {
                System.Diagnostics.Trace.WriteLine("Attempt to delete " + count.ToString() + ". Exception Trying to Delete Directory: " + ex.Message + ". Will retry.");
                needToDelete = true;
            }
        }
    }

    private void CheckDefaultArgs(string resultPath, int exitCode)
    {
        // Every setting is reset first so that values from an earlier conversion never survive a
        // run whose result file is missing, empty or not JSON.
        this.SetConversionError(string.Empty);
        this.SetRequestOptions(new RequestOptions());
        this.SetIsCookiesEnabled(false);
        this.SetIsJavascriptEnabled(false);
        this.SetPageZoomFontPercentage(0d);
        this.SetDisplayOptions(null);
        if (!File.Exists(resultPath))
        {
            // With no result file, a nonzero exit code is an error, while exit code zero returns
            // and leaves the defaults set above.
            if (exitCode != 0)
            {
                throw new System.Exception(StringTable.Get(-1976345169) + exitCode.ToString() + StringTable.Get(-1976345242));
            }
            return;
        }

        string inText = TextDecoder.Decode(File.ReadAllBytes(resultPath));
        if (string.IsNullOrEmpty(inText) || inText.Trim().Length == 0)
        {
            return;
        }

        JObject o;
        try
        {
            o = JObject.Parse(inText);
        }
        catch (System.Exception ex)
        {
            Trace.WriteLine("Error Reading PDF convert parameters: " + ex.Message);
            return;
        } // could not be json. return out and use file as is

        string baseUrlError = o.Value<string>("error");
        if (!string.IsNullOrEmpty(baseUrlError))
        {
            // The log text is stored before throwing so that the browser's log stays available for
            // the failed run.
            this.SetLogText(o);
            throw new System.Exception(baseUrlError);
        }

        JObject docInfo = o.Value<JObject>("document");
        if (docInfo != null)
        {
            this.GetRequestOptions().SetDisplayWidth(docInfo.Value<int>("displayWidth"));
            this.GetRequestOptions().SetDisplayHeight(docInfo.Value<int>("displayHeight"));
            // When zoom uses the browser width, a reported height above the maximum PDF page
            // height is replaced by that maximum.
            if (this.PageZoomUsesBrowserWidth() && this.GetRequestOptions().GetDisplayHeight() > MaximumPdfPageSize.Height)
            {
                this.GetRequestOptions().SetDisplayHeight(MaximumPdfPageSize.Height);
            }
            // Screen sizes are read as doubles and truncated, so 1280.7 becomes 1280.
            this.GetRequestOptions().SetScreenWidth((int)docInfo.Value<double>("screenWidth"));
            this.GetRequestOptions().SetScreenHeight((int)docInfo.Value<double>("screenHeight"));
            this.GetRequestOptions().SetUserAgent(docInfo.Value<string>("userAgent") ?? string.Empty);
            this.GetRequestOptions().SetDocBaseUrl(docInfo.Value<string>("baseUrl") ?? string.Empty);
            this.GetRequestOptions().SetTitle(docInfo.Value<string>("title") ?? string.Empty);
            this.GetRequestOptions().SetZoomFactor(docInfo.Value<double>("zoomFactor"));
            // A missing or null flag reads as false through GetValueOrDefault.
            this.SetIsCookiesEnabled(docInfo.Value<bool?>("isNavigatorCookieEnabled").GetValueOrDefault());
            this.SetIsJavascriptEnabled(docInfo.Value<bool?>("isNavigatorJavaScriptEnabled").GetValueOrDefault());
            // The font percentage is taken from the result only when UseBrowserWidthForZoom is
            // true; otherwise it stays at 0.
            this.SetPageZoomFontPercentage(this.UseBrowserWidthForZoom() ? docInfo.Value<double?>("pageZoomFontPercentage").GetValueOrDefault() : 0d);
            SetFontAdjustERRORLogMessage(docInfo);
        }

        JArray jsConsoleErrors = o.Value<JArray>("jsConsoleErrors");
        if (jsConsoleErrors != null)
        {
            // Script console errors are passed on only when the result contains that array.
            SetJavaScriptConsoleContent(jsConsoleErrors);
        }

        SetLogText(o);
    }

    #endregion private methods

}
