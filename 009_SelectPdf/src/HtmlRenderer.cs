/*
 * Collects rendering options through paired getter and setter methods, then runs one conversion at
 * a time. A GUID-named folder is created under the working directory or the system temp folder.
 * The options are serialised to JSON, encrypted and written there, and an external tool is started
 * with that folder and three file names as arguments. When the tool exits, or is killed on
 * timeout, its output file is read as bytes or as an image, and the result file and exit code go
 * to LoadConfig. A missing result or any exception becomes an error message that is classed as
 * retryable or not, and the folder is always removed afterwards.
 */
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Drawing;
using System.Text;
using System.Threading;

internal sealed partial class HtmlRenderer
{
    private string workingDirectory;
    private string toolPath;
    private int quality;
    private bool isEnabled;
    private int delay;
    private bool compress;
    private bool trim;
    private bool invert;
    private FieldType2 mode;
    private SizeF pageSize;
    private Size imageSize;
    private byte[] data;
    /// <summary>
    /// Set by CreateTempDirectory on every conversion and read later by DeleteTempDirectory and
    /// ReleaseTempFiles, so it always names the folder of the most recent conversion on this
    /// instance.
    /// </summary>
    private string tempPath = string.Empty;
    private Encoding textEncoding;
    private string label;
    private string css = string.Empty;
    private string script = string.Empty;
    private Dictionary<string, string> headers;
    private Dictionary<string, string> formFields;
    private Dictionary<string, string> cookies;
    /// <summary>
    /// Starts true; BuildOptionsJson sends it only in combination with HasFixedHeight, so a fixed
    /// image height switches the default-settings flag off regardless of this value.
    /// </summary>
    private bool useDefaultSettings = true;
    /// <summary>
    /// Chooses the descriptor branch in ResolveUrl; the ToolPath setter clears it, so setting a
    /// tool path always selects the plain path branch.
    /// </summary>
    private bool useDefaultSource;
    private readonly List<string> sourceFiles = new List<string>();
    private bool allowRedirect;
    private bool landscape;
    private bool crop;
    private bool enableCache = true;
    private bool transparent = true;
    /// <summary>
    /// Feeds both the options JSON and the process wait in RunExternalTool, where 30 seconds plus
    /// the delay are added on top.
    /// </summary>
    private int timeoutMs = 60000;
    private bool overlay;
    private int density;
    private bool border;
    private bool fit;
    private float marginTop;
    private float marginRight;
    private float marginBottom;
    private float marginLeft;
    private string title;
    private string[] filters = new string[0];
    /// <summary>
    /// Written to the options only when at least one filter is set; the same holds for retryDelay.
    /// </summary>
    private int maxRetries = 20;
    private int retryDelay;
    private string[] keywords = new string[0];
    private string[] blacklist = new string[0];
    private string author;
    private string subject;
    private int copies = 20;
    private string creator;
    private bool duplex;
    private bool collate = true;
    private bool reverse = true;
    private string footer;
    private int footerLines;
    private string header;
    private string language;
    private string watermark = string.Empty;
    private string[] attachments = new string[0];
    private string certificatePath;
    private string userName;
    private string password;
    private string domain;
    private string proxyHost;
    private string proxyUser;
    private string proxyPassword;
    /// <summary>
    /// Written to the options, together with proxyRetries, only when a user name is set, so these
    /// defaults of 20 have no effect otherwise.
    /// </summary>
    private int proxyPort = 20;
    private int proxyRetries = 20;
    /// <summary>
    /// Receives the caption built from annotations in ApplyAnnotationsFromJson.
    /// </summary>
    private LayoutDocument converter = new LayoutDocument();
    private JArray annotations;
    private bool debug;
    private string locale;
    private bool verbose = true;
    private int priority = 50;
    private string content;
    private string footnote;
    private bool encrypt;
    private bool useImages;
    private bool preview;
    private bool cropping;
    private double offset;
    private bool isLoaded;
    private bool isReady;
    private double scale;
    private ColorSpace range;
    private int retryLimit = 5;
    private int retryWaitMs = 5000;
    private string outputPath;
    /// <summary>
    /// Holds background cleanup threads started when deleting the temp folder fails; WaitForThreads
    /// joins and clears them at the end of each conversion.
    /// </summary>
    private List<Thread> threads = new List<Thread>();

    public HtmlRenderer() { }

    public static string StaticValueOne = StringResolver.Decode(-75727317);
    public static string StaticValueTwo = StringResolver.Decode(-75726900);

    public string WorkingDirectory() { return workingDirectory; }
    public void WorkingDirectory(string value) { workingDirectory = value; }

    public string ToolPath() { return toolPath; }
    public void ToolPath(string value) { toolPath = value; useDefaultSource = false; }

    /// <summary>
    /// Returns LongPathHelper's descriptor built from url and the source files when
    /// useDefaultSource is set and files are listed; otherwise url is ignored and the result is the
    /// normalised tool path wrapped in two resolved strings.
    /// </summary>
    private string ResolveUrl(string url)
    {
        if (useDefaultSource && sourceFiles.Count > 0)
        {
            return LongPathHelper.BuildDescriptor(StringResolver.Decode(-75728883), url, sourceFiles, StringResolver.Decode(-75672941), StringResolver.Decode(-75728441));
        }
        return StringResolver.Decode(-75728405) + LongPathHelper.NormalizePath(ToolPath()) + StringResolver.Decode(-75727644);
    }

    public int Quality() { return quality; }
    public void Quality(int value) { quality = value; }

    public bool IsEnabled() { return isEnabled; }
    public void IsEnabled(bool value) { isEnabled = value; }

    public int Delay() { return delay; }
    public void Delay(int value) { delay = value; }

    public bool Compress() { return compress; }
    public void Compress(bool value) { compress = value; }

    public bool Trim() { return trim; }
    public void Trim(bool value) { trim = value; }

    public bool Invert() { return invert; }
    public void Invert(bool value) { invert = value; }

    public FieldType2 Mode() { return mode; }
    public void Mode(FieldType2 value) { mode = value; }

    public string Css() { return css; }
    public void Css(string value) { css = value; }

    public string Script() { return script; }
    public void Script(string value) { script = value; }

    public bool UseDefaultSettings() { return useDefaultSettings; }
    public void UseDefaultSettings(bool value) { useDefaultSettings = value; }

    public Dictionary<string, string> Headers() { return headers; }
    public void Headers(Dictionary<string, string> value) { headers = value; }

    public Dictionary<string, string> FormFields() { return formFields; }
    public void FormFields(Dictionary<string, string> value) { formFields = value; }

    public Dictionary<string, string> Cookies() { return cookies; }
    public void Cookies(Dictionary<string, string> value) { cookies = value; }

    public SizeF PageSize() { return pageSize; }
    /// <summary>
    /// Any non-positive dimension replaces the whole size, so (595, 0) becomes (1, 1), not (595,
    /// 1); this keeps the ratio in ComputeRatioHeight from using a zero page width.
    /// </summary>
    public void PageSize(SizeF value)
    {
        pageSize = value;
        if (pageSize.Width <= 0 || pageSize.Height <= 0)
        {
            pageSize = new SizeF(1, 1);
        }
    }

    public Size ImageSize() { return imageSize; }
    /// <summary>
    /// A zero width becomes 1024 and a negative height becomes 0. For example, (0, -5) is stored as
    /// (1024, 0), and a height of 0 means HasFixedHeight reports false.
    /// </summary>
    public void ImageSize(Size value)
    {
        imageSize = value;
        if (imageSize.Width == 0)
        {
            imageSize.Width = 1024;
        }
        if (imageSize.Height < 0)
        {
            imageSize.Height = 0;
        }
    }

    public byte[] Data() { return data; }
    public void Data(byte[] value) { data = value; }

    public Encoding TextEncoding() { return textEncoding; }
    public void TextEncoding(Encoding value) { textEncoding = value; }

    public bool AllowRedirect() { return allowRedirect; }
    public void AllowRedirect(bool value) { allowRedirect = value; }

    public bool Landscape() { return landscape; }
    public void Landscape(bool value) { landscape = value; }

    public bool Crop() { return crop; }
    public void Crop(bool value) { crop = value; }

    public bool EnableCache() { return enableCache; }
    public void EnableCache(bool value) { enableCache = value; }

    public bool Transparent() { return transparent; }
    public void Transparent(bool value) { transparent = value; }

    public int TimeoutMs() { return timeoutMs; }
    public void TimeoutMs(int value) { timeoutMs = value; }

    public bool Overlay() { return overlay; }
    public void Overlay(bool value) { overlay = value; }

    public int Density() { return density; }
    public void Density(int value) { density = value; }

    public bool Border() { return border; }
    public void Border(bool value) { border = value; }

    public bool Fit() { return fit; }
    public void Fit(bool value) { fit = value; }

    public float MarginTop() { return marginTop; }
    public void MarginTop(float value) { marginTop = value; }

    public float MarginRight() { return marginRight; }
    public void MarginRight(float value) { marginRight = value; }

    public float MarginBottom() { return marginBottom; }
    public void MarginBottom(float value) { marginBottom = value; }

    public float MarginLeft() { return marginLeft; }
    public void MarginLeft(float value) { marginLeft = value; }

    public string Title() { return title; }
    public void Title(string value) { title = value; }

    public string[] Filters() { return filters; }
    public void Filters(string[] value) { filters = value; }

    public int MaxRetries() { return maxRetries; }
    public void MaxRetries(int value) { maxRetries = value; }

    public int RetryDelay() { return retryDelay; }
    public void RetryDelay(int value) { retryDelay = value; }

    public string[] Keywords() { return keywords; }
    public void Keywords(string[] value) { keywords = value; }

    public string[] Blacklist() { return blacklist; }
    public void Blacklist(string[] value) { blacklist = value; }

    public string Author() { return author; }
    public void Author(string value) { author = value; }

    public string Subject() { return subject; }
    public void Subject(string value) { subject = value; }

    public int Copies() { return copies; }
    public void Copies(int value) { copies = value; }

    public string Creator() { return creator; }
    public void Creator(string value) { creator = value; }

    public bool Duplex() { return duplex; }
    public void Duplex(bool value) { duplex = value; }

    public bool Collate() { return collate; }
    public void Collate(bool value) { collate = value; }

    public bool Reverse() { return reverse; }
    public void Reverse(bool value) { reverse = value; }

    public string Footer() { return footer; }
    public void Footer(string value) { footer = value; }

    public int FooterLines() { return footerLines; }
    public void FooterLines(int value) { footerLines = value; }

    public string Header() { return header; }
    public void Header(string value) { header = value; }

    public string Language() { return language; }
    public void Language(string value) { language = value; }

    public string Watermark() { return watermark; }
    public void Watermark(string value) { watermark = value; }

    public string[] Attachments() { return attachments; }
    public void Attachments(string[] value) { attachments = value; }

    public string CertificatePath() { return certificatePath; }
    public void CertificatePath(string value) { certificatePath = value; }

    public string UserName() { return userName; }
    public void UserName(string value) { userName = value; }

    public string Password() { return password; }
    public void Password(string value) { password = value; }

    public string Domain() { return domain; }
    public void Domain(string value) { domain = value; }

    public string ProxyHost() { return proxyHost; }
    public void ProxyHost(string value) { proxyHost = value; }

    public string ProxyUser() { return proxyUser; }
    public void ProxyUser(string value) { proxyUser = value; }

    public string ProxyPassword() { return proxyPassword; }
    public void ProxyPassword(string value) { proxyPassword = value; }

    public int ProxyPort() { return proxyPort; }
    public void ProxyPort(int value) { proxyPort = value; }

    public int ProxyRetries() { return proxyRetries; }
    public void ProxyRetries(int value) { proxyRetries = value; }

    private LayoutDocument Converter() { return converter; }
    private void Converter(LayoutDocument value) { converter = value; }

    public JArray Annotations() { return annotations; }
    public void Annotations(JArray value) { annotations = value; }

    public bool Debug() { return debug; }
    public void Debug(bool value) { debug = value; }

    public string Locale() { return locale; }
    public void Locale(string value) { locale = value; }

    public bool Verbose() { return verbose; }
    public void Verbose(bool value) { verbose = value; }

    public int Priority() { return priority; }
    public void Priority(int value) { priority = value; }

    public string Content() { return content; }
    public void Content(string value) { content = value; }

    public string Footnote() { return footnote; }
    public void Footnote(string value) { footnote = value; }

    public bool Encrypt() { return encrypt; }
    public void Encrypt(bool value) { encrypt = value; }

    public bool UseImages() { return useImages; }
    public void UseImages(bool value) { useImages = value; }

    /// <summary>
    /// True only when images are in use and a positive image height has been set; this switches
    /// BuildOptionsJson to page-range content and suppresses the offset and default-settings flags.
    /// </summary>
    private bool HasFixedHeight()
    {
        if (!UseImages())
        {
            return false;
        }
        return imageSize.Height > 0;
    }

    /// <summary>
    /// Divides the image height by the usable page height in pixels and adds one. For example, with
    /// a 600 x 800 pt page and a 1000 px image width, ComputeRatioHeight gives 1000. Subtracting
    /// margins of 20 and 30 leaves 950, which is about 1266.67 px. A 3000 px image then gives
    /// ceil(2.37) + 1 = 4 pages. A non-positive usable height yields 1, and the result is never
    /// below 1.
    /// </summary>
    private int CountPages()
    {
        double available = PointsToPixels(ComputeRatioHeight() - MarginTop() - MarginBottom());
        if (available <= 0)
        {
            return 1;
        }
        int pages = (int)Math.Ceiling(imageSize.Height / available) + 1;
        if (pages >= 1)
        {
            return pages;
        }
        return 1;
    }

    /// <summary>
    /// Expresses the page height in the image's width scale. The ratio is the page width in pixels
    /// divided by the image width, and the page height is divided by it. For example, a 600 pt
    /// width is 800 px, over a 1000 px image that is 0.8, and an 800 pt height becomes 1000.
    /// </summary>
    private double ComputeRatioHeight()
    {
        double ratio = PointsToPixels(pageSize.Width) / imageSize.Width;
        return pageSize.Height / ratio;
    }

    public bool IsFixedHeightEnabled() { return HasFixedHeight(); }

    /// <summary>
    /// Converts the image height from pixels to points at 3/4, so 1000 px gives 750.
    /// </summary>
    public double GetScaledHeight() { return PixelsToPoints(imageSize.Height); }

    public bool Preview() { return preview; }
    public void Preview(bool value) { preview = value; }

    public bool Cropping() { return cropping; }
    public void Cropping(bool value) { cropping = value; }

    public double Offset() { return offset; }
    public void Offset(double value) { offset = value; }

    public bool IsLoaded() { return isLoaded; }
    private void IsLoaded(bool value) { isLoaded = value; }

    public bool IsReady() { return isReady; }
    private void IsReady(bool value) { isReady = value; }

    /// <summary>
    /// True when either flag is set; both flags have private setters, so only this class can change
    /// them.
    /// </summary>
    public bool CheckReady()
    {
        if (IsLoaded())
        {
            return true;
        }
        return IsReady();
    }

    public double Scale() { return scale; }
    private void Scale(double value) { scale = value; }

    public ColorSpace Range() { return range; }
    private void Range(ColorSpace value) { range = value; }

    /// <summary>
    /// Formats Content into a range string bounded by the page count, then parses it back into a
    /// page list against the same count; CountPages is pure, so both calls agree.
    /// </summary>
    public List<int> SplitPages()
    {
        string ranges = PageRangeParser.FormatPageRanges(Content(), CountPages());
        return PageRangeParser.ParsePageList(ranges, CountPages());
    }

    public int RetryLimit() { return retryLimit; }
    public void RetryLimit(int value) { retryLimit = value; }

    public int RetryWaitMs() { return retryWaitMs; }
    public void RetryWaitMs(int value) { retryWaitMs = value; }

    public string OutputPath() { return outputPath; }
    public void OutputPath(string value) { outputPath = value; }

    /// <summary>
    /// Uses 96 pixels per inch against 72 points per inch, so 72 pt becomes 96 px; PixelsToPoints
    /// is the exact inverse.
    /// </summary>
    private static double PointsToPixels(double value) { return value * 4.0 / 3.0; }

    private static double PixelsToPoints(double value) { return value * 3.0 / 4.0; }

    /// <summary>
    /// Passes the address with no markup and isHtml false, so the options carry the address key
    /// rather than the markup key.
    /// </summary>
    public byte[] RenderToBytes(string url, out LayoutDocument document, out string error)
    {
        return DownloadBytes(url, null, null, false, out document, out error);
    }

    /// <summary>
    /// When isEnabled is set and a base address is given, a base address that parses as a file URI
    /// raises an exception that escapes to the caller, because only UriFormatException is caught. A
    /// base address that cannot be parsed at all is ignored and conversion proceeds.
    /// </summary>
    public byte[] RenderHtmlToBytes(string html, string baseUrl, out LayoutDocument document, out string error)
    {
        if (isEnabled && !string.IsNullOrEmpty(baseUrl))
        {
            try
            {
                UriBuilder builder = new UriBuilder(baseUrl);
                if (builder.Uri.IsFile)
                {
                    throw new Exception(StringResolver.Decode(-75727763));
                }
            }
            catch (UriFormatException) { }
        }
        return DownloadBytes(null, html, baseUrl, true, out document, out error);
    }

    public Image LoadImage(string url)
    {
        return DownloadImage(url, null, null, false);
    }

    public Image LoadImageFromHtml(string html, string baseUrl)
    {
        return DownloadImage(null, html, baseUrl, true);
    }

    /// <summary>
    /// The base directory must already exist or a DirectoryNotFoundException naming it is thrown.
    /// Only the GUID-named subfolder is created, and its full path is stored in tempPath so the
    /// later cleanup removes exactly that folder.
    /// </summary>
    private string CreateTempDirectory()
    {
        string directory = workingDirectory;
        if (string.IsNullOrEmpty(directory))
        {
            directory = Path.GetTempPath();
        }
        if (!Directory.Exists(directory))
        {
            throw new DirectoryNotFoundException(StringResolver.Decode(-75729346) + directory + StringResolver.Decode(-75728267));
        }
        DirectoryInfo created = Directory.CreateDirectory(Path.Combine(directory, Guid.NewGuid().ToString()));
        tempPath = created.FullName;
        return tempPath;
    }

    /// <summary>
    /// Deletes the folder recursively. Any exception is swallowed and a background thread retries
    /// through ReleaseTempFiles, so cleanup never replaces the conversion's own result or error.
    /// </summary>
    private void DeleteTempDirectory()
    {
        try
        {
            if (Directory.Exists(tempPath))
            {
                Directory.Delete(tempPath, true);
            }
        }
        catch (Exception)
        {
            // The thread is recorded in threads so WaitForThreads can join it before the
            // conversion method returns.
            Thread thread = new Thread(new ThreadStart(ReleaseTempFiles));
            thread.IsBackground = true;
            thread.Start();
            threads.Add(thread);
        }
    }

    /// <summary>
    /// Blocks the caller until every retry thread finishes, then clears the list so the next
    /// conversion starts with none.
    /// </summary>
    private void WaitForThreads()
    {
        if (threads.Count > 0)
        {
            foreach (Thread thread in threads)
            {
                thread.Join();
            }
            threads.Clear();
        }
    }

    /// <summary>
    /// Pass result as null. The failure check tests result for null, so a non-null incoming value
    /// is reported as success even when the tool produced no output.
    /// </summary>
    public void ConvertToBytes(string url, ref byte[] result, ref bool retryable, ref string errorMessage, ref string innerErrorMessage)
    {
        ConvertToBytesInternal(url, null, null, false, ref result, ref retryable, ref errorMessage, ref innerErrorMessage);
    }

    /// <summary>
    /// Steps must run in order: create the folder, write the encrypted options, run the tool, read
    /// the output, then pass the result file and exit code to LoadConfig. Any exception is caught
    /// here, and its message, plus the inner message if present, goes to the ref outputs together
    /// with the retryable flag.
    /// </summary>
    private void ConvertToBytesInternal(string url, string html, string baseUrl, bool isHtml, ref byte[] result, ref bool retryable, ref string errorMessage, ref string innerErrorMessage)
    {
        try
        {
            string directory = CreateTempDirectory();
            // Three separate GUIDs keep the options, output and result files distinct inside the
            // fresh folder; only the bare names are passed to the tool, which is given the folder
            // separately.
            string optionsName = Guid.NewGuid().ToString();
            string outputName = Guid.NewGuid().ToString();
            string resultName = Guid.NewGuid().ToString();
            string optionsFile = Path.Combine(directory, optionsName);
            string outputFile = Path.Combine(directory, outputName);
            string resultFile = Path.Combine(directory, resultName);
            string options = BuildOptionsJson(url, html, baseUrl, isHtml, StringResolver.Decode(-75652869));
            // The options JSON is never written as plain text; AesStringCipher encrypts the whole
            // string before it reaches disk.
            File.WriteAllBytes(optionsFile, AesStringCipher.Encrypt(options));
            int exitCode = RunExternalTool(directory, optionsName, outputName, resultName);
            if (File.Exists(outputFile))
            {
                result = File.ReadAllBytes(outputFile);
            }
            // Runs even when no output file exists, so the result file and exit code are always
            // handed to LoadConfig before the null check.
            LoadConfig(resultFile, exitCode);
            if (result == null)
            {
                // The message embeds the tool's exit code, and its wording decides the retryable
                // flag through IsRetryableError.
                string message = StringResolver.Decode(-75729010) + exitCode.ToString() + StringResolver.Decode(-75678977);
                retryable = IsRetryableError(message);
                errorMessage = message;
            }
        }
        catch (Exception ex)
        {
            retryable = IsRetryableError(ex.Message);
            errorMessage = ex.Message;
            if (ex.InnerException != null)
            {
                innerErrorMessage = ex.InnerException.Message;
            }
        }
        finally
        {
            DeleteTempDirectory();
        }
        // Placed after the finally block; because every exception is caught above, this join runs
        // on every path.
        WaitForThreads();
    }

    public void ConvertToImage(string url, ref Image result, ref bool retryable, ref string errorMessage)
    {
        ConvertToImageInternal(url, null, null, false, ref result, ref retryable, ref errorMessage);
    }

    /// <summary>
    /// Works like ConvertToBytesInternal but decodes the output into an Image. Output bytes that
    /// are not a valid image raise an exception that becomes the error message. No inner exception
    /// message is reported here.
    /// </summary>
    private void ConvertToImageInternal(string url, string html, string baseUrl, bool isHtml, ref Image result, ref bool retryable, ref string errorMessage)
    {
        try
        {
            string directory = CreateTempDirectory();
            string optionsName = Guid.NewGuid().ToString();
            string outputName = Guid.NewGuid().ToString();
            string resultName = Guid.NewGuid().ToString();
            string optionsFile = Path.Combine(directory, optionsName);
            string outputFile = Path.Combine(directory, outputName);
            string resultFile = Path.Combine(directory, resultName);
            string options = BuildOptionsJson(url, html, baseUrl, isHtml, StringResolver.Decode(-75632916));
            File.WriteAllBytes(optionsFile, AesStringCipher.Encrypt(options));
            int exitCode = RunExternalTool(directory, optionsName, outputName, resultName);
            if (File.Exists(outputFile))
            {
                byte[] bytes = File.ReadAllBytes(outputFile);
                // Image.FromStream requires its stream to stay open for the image's lifetime, so
                // the MemoryStream is left undisposed.
                result = Image.FromStream(new MemoryStream(bytes));
            }
            LoadConfig(resultFile, exitCode);
            if (result == null)
            {
                string message = StringResolver.Decode(-75729010) + exitCode.ToString() + StringResolver.Decode(-75678977);
                retryable = IsRetryableError(message);
                errorMessage = message;
            }
        }
        catch (Exception ex)
        {
            retryable = IsRetryableError(ex.Message);
            errorMessage = ex.Message;
        }
        finally
        {
            DeleteTempDirectory();
        }
        WaitForThreads();
    }

    /// <summary>
    /// Builds one JSON object per conversion. Fixed values are always written, while optional text,
    /// arrays and maps are added only when non-empty. The result is returned as indented text for
    /// encryption.
    /// </summary>
    private string BuildOptionsJson(string url, string html, string baseUrl, bool isHtml, string outputFormat)
    {
        JObject options = new JObject();
        // Markup and address inputs are exclusive: markup mode writes the markup (empty if null)
        // and an optional base address, and address mode writes only the address.
        if (isHtml)
        {
            options[StringResolver.Decode(-75728976)] = html ?? string.Empty;
            if (!string.IsNullOrEmpty(baseUrl))
            {
                options[StringResolver.Decode(-75729087)] = baseUrl;
            }
        }
        else
        {
            options[StringResolver.Decode(-75634114)] = url ?? string.Empty;
        }
        options[StringResolver.Decode(-75729069)] = outputFormat;
        options[StringResolver.Decode(-75729050)] = quality;
        options[StringResolver.Decode(-75729144)] = delay;
        options[StringResolver.Decode(-75729136)] = compress;
        options[StringResolver.Decode(-75729094)] = TimeoutMs();
        options[StringResolver.Decode(-75729719)] = imageSize.Width;
        options[StringResolver.Decode(-75729699)] = imageSize.Height;
        // Only FieldType2.Print selects the first resolved mode string; every other value selects
        // the second.
        options[StringResolver.Decode(-75729690)] = mode == FieldType2.Print ? StringResolver.Decode(-75729789) : StringResolver.Decode(-75729674);
        // Computed the same way as in ComputeRatioHeight; used below to convert the offset into
        // image scale.
        double ratio = PointsToPixels(pageSize.Width) / imageSize.Width;
        // The image width in points, so a 1024 px width is sent as 768.
        options[StringResolver.Decode(-75729761)] = PixelsToPoints(imageSize.Width);
        options[StringResolver.Decode(-75729748)] = ComputeRatioHeight();
        options[StringResolver.Decode(-75729742)] = (double)MarginTop();
        options[StringResolver.Decode(-75729854)] = (double)MarginRight();
        options[StringResolver.Decode(-75729839)] = (double)MarginBottom();
        options[StringResolver.Decode(-75729818)] = (double)MarginLeft();
        options[StringResolver.Decode(-75729804)] = Overlay();
        // A density of zero or less is sent as 100.
        options[StringResolver.Decode(-75729916)] = Density() > 0 ? Density() : 100;
        options[StringResolver.Decode(-75729904)] = Reverse();
        options[StringResolver.Decode(-75729862)] = Border();
        options[StringResolver.Decode(-75729472)] = Fit();
        // A fixed image height always sends false here, whatever useDefaultSettings holds.
        options[StringResolver.Decode(-75729443)] = useDefaultSettings && !HasFixedHeight();
        if (Preview() || Offset() > 0)
        {
            options[StringResolver.Decode(-75729437)] = true;
        }
        // The cropping flag is written only when preview is on or a positive offset is set, the
        // same condition as the line above.
        if (Cropping())
        {
            if (Preview() || Offset() > 0)
            {
                options[StringResolver.Decode(-75729526)] = true;
            }
        }
        // The offset is divided by the page ratio. For example, an offset of 400 with a ratio of
        // 0.8 is sent as 500. It is omitted when a fixed height is in effect.
        if (Offset() > 0 && !HasFixedHeight())
        {
            options[StringResolver.Decode(-75729506)] = Offset() / ratio;
        }
        options[StringResolver.Decode(-75729479)] = invert;
        options[StringResolver.Decode(-75729600)] = Crop();
        options[StringResolver.Decode(-75729558)] = Landscape();
        // Caching is requested only when isEnabled is false, so enabling it always sends false.
        options[StringResolver.Decode(-75729551)] = !isEnabled && EnableCache();
        options[StringResolver.Decode(-75729639)] = Transparent();
        options[StringResolver.Decode(-75729632)] = Duplex();
        if (!string.IsNullOrEmpty(Author()))
        {
            options[StringResolver.Decode(-75730232)] = Author();
        }
        if (!string.IsNullOrEmpty(Subject()))
        {
            options[StringResolver.Decode(-75730212)] = Subject();
        }
        options[StringResolver.Decode(-75730204)] = Copies();
        if (!string.IsNullOrEmpty(Creator()))
        {
            options[StringResolver.Decode(-75730278)] = Creator();
        }
        // Retry count and delay accompany the filter list and are omitted when there are no
        // filters.
        if (Filters() != null && Filters().Length != 0)
        {
            options[StringResolver.Decode(-75730262)] = new JArray(Filters());
            options[StringResolver.Decode(-75730249)] = MaxRetries();
            options[StringResolver.Decode(-75730346)] = RetryDelay();
        }
        if (Keywords() != null && Keywords().Length != 0)
        {
            options[StringResolver.Decode(-75730320)] = new JArray(Keywords());
        }
        options[StringResolver.Decode(-75730415)] = Collate();
        if (Attachments() != null && Attachments().Length != 0)
        {
            options[StringResolver.Decode(-75730374)] = new JArray(Attachments());
        }
        if (Blacklist() != null && Blacklist().Length != 0)
        {
            options[StringResolver.Decode(-75729983)] = new JArray(Blacklist());
        }
        // The redirect flag is sent only when at least one header is present.
        if (headers != null && headers.Count > 0)
        {
            JObject headerObject = new JObject();
            foreach (KeyValuePair<string, string> pair in headers)
            {
                headerObject[pair.Key] = pair.Value;
            }
            options[StringResolver.Decode(-75729945)] = headerObject;
            options[StringResolver.Decode(-75730036)] = AllowRedirect();
        }
        if (formFields != null && formFields.Count > 0)
        {
            JObject fieldObject = new JObject();
            foreach (KeyValuePair<string, string> pair in formFields)
            {
                fieldObject[pair.Key] = pair.Value;
            }
            options[StringResolver.Decode(-75730013)] = fieldObject;
        }
        if (cookies != null && cookies.Count > 0)
        {
            JObject cookieObject = new JObject();
            foreach (KeyValuePair<string, string> pair in cookies)
            {
                cookieObject[pair.Key] = pair.Value;
            }
            options[StringResolver.Decode(-75730104)] = cookieObject;
        }
        if (!string.IsNullOrEmpty(css))
        {
            options[StringResolver.Decode(-75730083)] = css;
        }
        if (!string.IsNullOrEmpty(script))
        {
            options[StringResolver.Decode(-75730068)] = script;
        }
        if (!string.IsNullOrEmpty(Footer()))
        {
            string footerText = Footer();
            // A positive line count is appended to the footer text after a resolved separator; a
            // count of zero or less leaves the footer unchanged.
            if (FooterLines() > 0)
            {
                footerText = footerText + StringResolver.Decode(-75686886) + FooterLines().ToString();
            }
            options[StringResolver.Decode(-75730049)] = footerText;
        }
        if (!string.IsNullOrEmpty(Header()))
        {
            options[StringResolver.Decode(-75730173)] = Header();
        }
        if (!string.IsNullOrEmpty(Language()))
        {
            options[StringResolver.Decode(-75730153)] = Language();
        }
        // Password, domain and all proxy settings are nested under the user-name check, so none of
        // them are sent when no user name is set, even if they have values.
        if (!string.IsNullOrEmpty(UserName()))
        {
            options[StringResolver.Decode(-75730117)] = UserName();
            if (!string.IsNullOrEmpty(Password()))
            {
                options[StringResolver.Decode(-75730741)] = Password();
            }
            if (!string.IsNullOrEmpty(Domain()))
            {
                options[StringResolver.Decode(-75730729)] = Domain();
            }
            if (!string.IsNullOrEmpty(ProxyHost()))
            {
                options[StringResolver.Decode(-75730701)] = ProxyHost();
            }
            if (!string.IsNullOrEmpty(ProxyUser()))
            {
                options[StringResolver.Decode(-75730791)] = ProxyUser();
            }
            if (!string.IsNullOrEmpty(ProxyPassword()))
            {
                options[StringResolver.Decode(-75730771)] = ProxyPassword();
            }
            options[StringResolver.Decode(-75730767)] = ProxyPort();
            options[StringResolver.Decode(-75730856)] = ProxyRetries();
        }
        options[StringResolver.Decode(-75730846)] = Debug();
        options[StringResolver.Decode(-75730934)] = Verbose();
        options[StringResolver.Decode(-75730923)] = Priority();
        if (!string.IsNullOrEmpty(Locale()))
        {
            options[StringResolver.Decode(-75730890)] = Locale();
        }
        // With a fixed height the content is reformatted as page ranges bounded by CountPages.
        // Otherwise non-empty content is passed through unchanged.
        if (HasFixedHeight())
        {
            options[StringResolver.Decode(-75730491)] = PageRangeParser.FormatPageRanges(Content(), CountPages());
        }
        else if (!string.IsNullOrEmpty(Content()))
        {
            options[StringResolver.Decode(-75730491)] = Content();
        }
        if (!string.IsNullOrEmpty(Footnote()))
        {
            options[StringResolver.Decode(-75730454)] = Footnote();
        }
        options[StringResolver.Decode(-75730550)] = Encrypt();
        // This final key is always written as false, whatever the instance state.
        options[StringResolver.Decode(-75730535)] = false;
        return options.ToString(Formatting.Indented);
    }

    /// <summary>
    /// Resolves the tool folder from ToolPath through LongPathHelper, starts the executable there
    /// with the conversion folder and file names, and waits. It returns the exit code, or throws
    /// when the wait expires.
    /// </summary>
    private int RunExternalTool(string directory, string optionsName, string outputName, string resultName)
    {
        string toolDirectory = LongPathHelper.ResolveLongPath(LongPathHelper.NormalizePath(ToolPath()), StringResolver.Decode(-75728582));
        string toolFile = Path.Combine(toolDirectory, StringResolver.Decode(-75728582));
        string arguments = StringResolver.Decode(-75730517) + directory + StringResolver.Decode(-75730524) + optionsName + StringResolver.Decode(-75730506) + outputName + StringResolver.Decode(-75730621) + resultName;
        if (!string.IsNullOrEmpty(CertificatePath()))
        {
            // A relative certificate path is made absolute against the current process directory,
            // because the tool runs with its own folder as working directory.
            string certificate = Path.IsPathRooted(CertificatePath()) ? CertificatePath() : Path.GetFullPath(CertificatePath());
            arguments = arguments + StringResolver.Decode(-75730596) + certificate + StringResolver.Decode(-75673161);
        }
        ProcessStartInfo startInfo = new ProcessStartInfo()
        {
            FileName = toolFile,
            Arguments = arguments,
            UseShellExecute = false,
            CreateNoWindow = true,
            WorkingDirectory = toolDirectory,
            RedirectStandardOutput = true,
            RedirectStandardError = true
        };
        Process process = new Process();
        int exitCode;
        try
        {
            process.StartInfo = startInfo;
            // Both redirected streams are read asynchronously by handlers that discard each line;
            // reading them keeps full pipe buffers from stalling the tool.
            process.OutputDataReceived += (sender, args) => { };
            process.ErrorDataReceived += (sender, args) => { };
            process.Start();
            process.BeginOutputReadLine();
            process.BeginErrorReadLine();
            // With the defaults this is 0 + 60000 + 30000 = 90000 ms. A sum of zero or less, from
            // negative settings or int overflow, falls back to 120000 ms.
            int waitMs = delay + TimeoutMs() + 30000;
            if (waitMs <= 0)
            {
                waitMs = 120000;
            }
            if (!process.WaitForExit(waitMs))
            {
                try
                {
                    // Failure to kill, for example because the process already exited, is ignored
                    // so the timeout exception still reports the wait in whole seconds, 90 with
                    // the defaults.
                    process.Kill();
                }
                catch { }
                string prefix = StringResolver.Decode(-75730578);
                int seconds = waitMs / 1000;
                throw new Exception(prefix + seconds.ToString() + StringResolver.Decode(-75730669));
            }
            exitCode = process.ExitCode;
        }
        finally
        {
            process.Dispose();
        }
        return exitCode;
    }

    /// <summary>
    /// Reads an optional nested range object. A missing page defaults to 0, start to -1 and end to
    /// 0, so any missing field fails the check and leaves Range unchanged.
    /// </summary>
    private void ApplyRangeFromJson(JObject json)
    {
        JObject rangeObject = json.Value<JObject>(StringResolver.Decode(-75730973));
        if ((object)rangeObject == null)
        {
            return;
        }
        int page = rangeObject.Value<int?>(StringResolver.Decode(-75668731)).GetValueOrDefault();
        double start = rangeObject.Value<double?>(StringResolver.Decode(-75730960)).GetValueOrDefault(-1);
        double end = rangeObject.Value<double?>(StringResolver.Decode(-75731058)).GetValueOrDefault();
        if (page < 1 || start < 0 || end <= 0)
        {
            return;
        }
        // A start past the end is clamped. For example, start 400 and end 350 becomes start 350,
        // giving a length of 0.
        if (start > end)
        {
            start = end;
        }
        // The page is stored zero-based, with the length and end as floats and the current Scale.
        // For example, page 2, start 100 and end 350 stores 1, 250 and 350.
        ColorSpace value = new ColorSpace();
        value.ovk = page - 1;
        value.ovl = (float)(end - start);
        value.ovm = (float)end;
        value.ovn = (float)Scale();
        value.ovo = true;
        value.ovp = json.Value<string>(StringResolver.Decode(-75731041));
        Range(value);
    }

    /// <summary>
    /// Formats each annotation's name, text and number with one resolved format string into a
    /// single text. The text replaces the watermark and is passed to the converter's SetCaption. An
    /// empty or absent array leaves both unchanged.
    /// </summary>
    private void ApplyAnnotationsFromJson(JObject json)
    {
        JArray items = json.Value<JArray>(StringResolver.Decode(-75731036));
        if ((object)items != null)
        {
            if (items.Count > 0)
            {
                StringBuilder builder = new StringBuilder();
                // The foreach casts every element to JObject, so an array element that is not an
                // object throws InvalidCastException.
                foreach (JObject item in items)
                {
                    string name = item.Value<string>(StringResolver.Decode(-75651414)) ?? string.Empty;
                    string text = item.Value<string>(StringResolver.Decode(-75731018)) ?? string.Empty;
                    int number = item.Value<int>(StringResolver.Decode(-75731133));
                    builder.AppendFormat(StringResolver.Decode(-75731106), name, text, number);
                }
                Watermark(builder.ToString());
                Converter().SetCaption(Watermark());
            }
        }
    }

    /// <summary>
    /// Empty or null messages are never retryable. Otherwise the lowercased message is retryable if
    /// it contains the first resolved marker, any of the next five, or the last one, checked in
    /// that order with the first match deciding.
    /// </summary>
    private static bool IsRetryableError(string message)
    {
        if (string.IsNullOrEmpty(message))
        {
            return false;
        }
        string lower = message.ToLower();
        if (!lower.Contains(StringResolver.Decode(-75731104)))
        {
            if (!lower.Contains(StringResolver.Decode(-75731088)) && !lower.Contains(StringResolver.Decode(-75634112)) && !lower.Contains(StringResolver.Decode(-75731198)) && !lower.Contains(StringResolver.Decode(-75731181)) && !lower.Contains(StringResolver.Decode(-75731137)))
            {
                return lower.Contains(StringResolver.Decode(-75731752));
            }
        }
        return true;
    }

    /// <summary>
    /// Runs on a background thread and reads tempPath when it executes, so it deletes whatever
    /// folder the field names at that moment.
    /// </summary>
    private void ReleaseTempFiles()
    {
        DeleteDirectory(tempPath);
    }
}
