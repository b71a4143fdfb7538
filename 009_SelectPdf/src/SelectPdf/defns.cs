/*
 * Declares the public option enums used to describe PDF output, plus the internal HtmlRenderer
 * code that finds a bundled tool folder, runs one conversion, and reads back its results.
 * DownloadBytes and DownloadImage both call EnsureNativeFile first, which fills ToolPath,
 * sourceFiles and useDefaultSource once. They then check that a required file exists in that
 * folder and run a download object on a thread they wait for. A non-null OutputFile on that object
 * is turned into an exception. LoadConfig clears the converter state and then refills it from an
 * encrypted JSON file, and DeleteDirectory removes a folder with retries.
 */
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.IO;
using System.Linq;
using System.Net.Http;
using System.Reflection;
using System.Runtime.Serialization.Json;
using System.Security.Cryptography.X509Certificates;
using System.Threading;
using System.Web;
using System.Web.UI;

namespace SelectPdf
{
    #region SelectPdf public enums

    /// <summary>
    /// Values 4 to 6 mirror 1 to 3, using the bounding box instead of the page; None = 0 is the
    /// default for an uninitialised field.
    /// </summary>
    public enum PdfDestinationFitMode
    {
        None = 0,
        EntirePage = 1,
        EntirePageWidth = 2,
        EntirePageHeight = 3,
        BoundingBox = 4,
        BoundingBoxWidth = 5,
        BoundingBoxHeight = 6,
    }

    public enum PdfEncryptionAlgorithm
    {
        RC4 = 1,
        AES = 2,
    }

    /// <summary>
    /// Higher numbers mean longer keys, even though the members are listed from longest to
    /// shortest, so callers that compare values get size order.
    /// </summary>
    public enum PdfEncryptionKeySize
    {
        EncryptKey256Bit = 3,
        EncryptKey128Bit = 2,
        EncryptKey40Bit = 1,
    }

    /// <summary>
    /// Uses the same numbers 1 to 14 for the same faces as PdfStandardFont; only slot 0 differs
    /// (None here, Custom there).
    /// </summary>
    public enum PdfFontType
    {
        None = 0,
        Helvetica = 1,
        HelveticaBold = 2,
        HelveticaOblique = 3,
        HelvetivaBoldOblique = 4,
        Courier = 5,
        CourierBold = 6,
        CourierOblique = 7,
        CourierBoldOblique = 8,
        TimesRoman = 9,
        TimesBold = 10,
        TimesBoldItalic = 11,
        TimesItalic = 12,
        Symbol = 13,
        ZapfDingbats = 14,
    }

    public enum PdfGradientDirection
    {
        Horizontal = 0,
        Vertical = 1,
        ForwardDiagonal = 2,
        BackwardDiagonal = 3,
    }

    public enum PdfHorizontalAlign
    {
        Left = 0,
        Center = 1,
        Right = 2,
    }

    /// <summary>
    /// Default = -1 sits outside the 0-based style codes, so it can mean that no explicit style was
    /// chosen.
    /// </summary>
    public enum PdfLineCapStyle
    {
        Default = -1,
        ButtCap = 0,
        RoundCap = 1,
        ProjectingSquareCap = 2,
    }

    public enum PdfLineDashStyle
    {
        Default = -1,
        Solid = 0,
        Dash = 1,
        Dot = 2,
        DashDot = 3,
        DashDotDot = 4,
    }

    public enum PdfLineJoinStyle
    {
        Default = -1,
        MitterJoin = 0,
        RoundJoin = 1,
        BevelJoin = 2,
    }

    public enum PdfPageOrientation
    {
        Portrait = 0,
        Landscape = 1,
    }

    /// <summary>
    /// Each value equals its angle in degrees, so a cast to int yields 0, 90, 180 or 270 directly.
    /// </summary>
    public enum PdfPageRotation
    {
        Rotate_0 = 0,
        Rotate_90 = 90,
        Rotate_180 = 180,
        Rotate_270 = 270,
    }

    public enum PdfPortfolioViewMode
    {
        Details = 0,
        Tile = 1,
    }

    public enum PdfRasterizerColorSpace
    {
        RGB = 0,
        Gray = 1,
    }

    /// <summary>
    /// Full = 0 is the default for an unset field; the other members each select a named standard
    /// profile.
    /// </summary>
    public enum PdfStandard
    {
        Full = 0,
        PdfA = 1,
        PdfX = 2,
        PdfSiqQLevelA = 3,
        PdfSiqQLevelB = 4,
        PdfA2B = 5,
        PdfA3B = 6,
        PdfA3U = 7,
        PdfA3A = 8,
    }

    public enum PdfStandardCJKFont
    {
        HeiseiKakuGothicW5 = 0,
        HeiseiMinchoW3 = 1,
        HanyangSystemsGothicMedium = 2,
        HanyangSystemsShinMyeongJoMedium = 3,
        MonotypeHeiMedium = 4,
        MonotypeSungLight = 5,
        SinoTypeSongLight = 6,
    }

    public enum PdfStandardFont
    {
        Custom = 0,
        Helvetica = 1,
        HelveticaBold = 2,
        HelveticaOblique = 3,
        HelveticaBoldOblique = 4,
        Courier = 5,
        CourierBold = 6,
        CourierOblique = 7,
        CourierBoldOblique = 8,
        TimesRoman = 9,
        TimesBold = 10,
        TimesBoldItalic = 11,
        TimesItalic = 12,
        Symbol = 13,
        ZapfDingbats = 14,
    }

    public enum PdfTagType
    {
        Document = 0,
        Part = 1,
        Section = 2,
        Division = 3,
        Paragraph = 4,
        Heading = 5,
        Heading1 = 6,
        Heading2 = 7,
        Heading3 = 8,
        Heading4 = 9,
        Heading5 = 10,
        Heading6 = 11,
        Span = 12,
        Figure = 13,
        List = 14,
        ListItem = 15,
        ListBody = 16,
        Label = 17,
        Table = 18,
        TableRow = 19,
        TableHeader = 20,
        TableDataCell = 21,
        Caption = 22,
        Link = 23,
        Quote = 24,
        Note = 25,
        Reference = 26,
        Code = 27,
        TableOfContents = 28,
        TableOfContentsItem = 29,
        Form = 30,
    }

    /// <summary>
    /// NotAnchored = 0 is the zero value, so a new template is unanchored unless a caller sets one
    /// of the corner or centre values.
    /// </summary>
    public enum PdfTemplateAnchoring
    {
        NotAnchored = 0,
        Center = 1,
        TopLeft = 2,
        TopRight = 3,
        BottomLeft = 4,
        BottomRight = 5,
    }

    /// <summary>
    /// NotDocked = 0 is the zero value; Fill = 5 is the only member that is not a single edge.
    /// </summary>
    public enum PdfTemplateDocking
    {
        NotDocked = 0,
        Top = 1,
        Bottom = 2,
        Left = 3,
        Right = 4,
        Fill = 5,
    }

    public enum PdfTextHorizontalAlign
    {
        Default = 0,
        Left = 1,
        Center = 2,
        Right = 3,
        Justify = 4,
    }

    public enum PdfTextVerticalAlign
    {
        Top = 0,
        Middle = 1,
        Bottom = 2,
    }

    public enum PdfVerticalAlign
    {
        Top = 0,
        Middle = 1,
        Bottom = 2,
    }

    public enum PdfViewerFullScreenExitMode
    {
        UseNone = 0,
        UseOutlines = 1,
        UseThumbs = 2,
        UseOC = 3,
    }

    public enum PdfViewerPageLayout
    {
        SinglePage = 0,
        OneColumn = 1,
        TwoColumnLeft = 2,
        TwoColumnRight = 3,
    }

    public enum PdfViewerPageMode
    {
        UseNone = 0,
        UseOutlines = 1,
        UseThumbs = 2,
        FullScreen = 3,
        UseOC = 4,
        UseAttachments = 5,
    }

    public enum PdfViewerTextOrder
    {
        L2R = 0,
        R2L = 1,
    }

    public enum RenderingEngine
    {
        Blink = 0,
        Chromium = 1,
        WebKit = 2,
        WebKitRestricted = 3,
    }

    public enum SecureProtocol
    {
        Tls11OrNewer = 0,
        Tls10 = 1,
        Ssl3 = 2,
    }

    public enum TextLayout
    {
        Original = 0,
        Reading = 1,
    }

    /// <summary>
    /// Paired with ZugferdSchema; the numbers run from the smallest profile (Minimum) up to
    /// Extended and XRechnung.
    /// </summary>
    public enum ZugferdProfile
    {
        Minimum = 0,
        BasicWL = 1,
        Basic = 2,
        En16931 = 3,
        Extended = 4,
        XRechnung = 5,
    }

    public enum ZugferdSchema
    {
        FacturX10 = 0,
        Zugferd20 = 1,
    }

    #endregion
}

namespace SelectPdf
{
    public abstract class PdfSectionElement
    {
        /// <summary>
        /// Because this abstract member is internal, only types in the same assembly can derive
        /// concrete subclasses of PdfSectionElement.
        /// </summary>
        internal abstract void BindElement(object target, object context);
    }
}

internal sealed partial class HtmlRenderer
{
    /// <summary>
    /// Does nothing once ToolPath() is already set, so only the first call's lookup counts. On
    /// Windows it tries a folder named fileName next to the entry assembly, then next to the
    /// executing assembly, and otherwise uses a formatted default and sets useDefaultSource. On
    /// other platforms it only uses a different formatted default.
    /// </summary>
    private void EnsureNativeFile(string fileName)
    {
        string path = (string)null;
        if (string.IsNullOrEmpty(ToolPath()))
        {
            if (Environment.OSVersion.Platform == PlatformID.Win32NT)
            {
                try
                {
                    string empty = string.Empty;
                    path = empty;
                    // GetEntryAssembly can return null under a host that is not a managed
                    // executable; path then stays empty and the executing-assembly branch is used.
                    Assembly entryAssembly = Assembly.GetEntryAssembly();
                    Assembly assembly = entryAssembly;
                    if (assembly != (Assembly)null)
                    {
                        Uri uri = new Uri(assembly.EscapedCodeBase);
                        string candidate = Path.Combine(Path.GetDirectoryName(uri.LocalPath), fileName);
                        path = candidate;
                        // Each candidate folder is recorded in sourceFiles whether or not it
                        // exists.
                        LongPathHelper.AddUniqueParentDirectory(sourceFiles, path);
                    }
                    if (!string.IsNullOrEmpty(path) && LongPathHelper.DirectoryExists(path))
                    {
                        ToolPath(path);
                    }
                    else
                    {
                        Uri uri = new Uri(Assembly.GetExecutingAssembly().EscapedCodeBase);
                        path = Path.Combine(Path.GetDirectoryName(uri.LocalPath), fileName);
                        LongPathHelper.AddUniqueParentDirectory(sourceFiles, path);
                        if (LongPathHelper.DirectoryExists(path))
                            ToolPath(path);
                        else
                        {
                            ToolPath(string.Format(StringResolver.Decode(-75727619), fileName));
                            useDefaultSource = true;
                        }
                    }
                }
                catch (Exception ex)
                {
                    Trace.WriteLine(StringResolver.Decode(-75728550) + ex.Message);
                    ToolPath(string.Format(StringResolver.Decode(-75727619), fileName));
                    useDefaultSource = true;
                }
            }
            else
                ToolPath(string.Format(StringResolver.Decode(-75728625), fileName));
        }
    }

    /// <summary>
    /// Returns the converted PDF bytes and sets layout and watermark from the converter state. When
    /// ready is false, sourceUrl is treated as an address to load and is normalised through
    /// UriBuilder. Throws before any work if the required tool file is missing.
    /// </summary>
    private byte[] DownloadBytes(string sourceUrl, string baseUrl, string footerHtml, bool ready, out LayoutDocument layout, out string watermark)
    {
        BytesDownload download = new BytesDownload();
        download.Owner = this;
        download.SourceUrl = sourceUrl;
        download.BaseUrl = baseUrl;
        download.FooterHtml = footerHtml;
        download.Ready = ready;
        if (!download.Ready)
        {
            UriBuilder uriBuilder = new UriBuilder(download.SourceUrl);
            // With blockLocalFiles set, file URIs are rejected before the tool is started.
            if (blockLocalFiles && uriBuilder.Uri.IsFile)
                throw new Exception(StringResolver.Decode(-75727763));
            download.SourceUrl = uriBuilder.Uri.ToString();
        }
        label = StringResolver.Decode(-75652869);
        EnsureNativeFile(StringResolver.Decode(-75728616));
        // The directory from EnsureNativeFile must contain this file; otherwise ResolveUrl builds
        // the error text, which is both traced and thrown.
        if (!LongPathHelper.FileExists(Path.Combine(LongPathHelper.NormalizePath(ToolPath()), StringResolver.Decode(-75728582))))
        {
            string message = ResolveUrl(StringResolver.Decode(-75728616));
            Trace.TraceError(message);
            throw new Exception(message);
        }
        Trace.WriteLine(StringResolver.Decode(-75729214) + (download.SourceUrl ?? StringResolver.Decode(-75729181)) + StringResolver.Decode(-75729156) + download.Ready.ToString());
        // Clears result fields so that only values written by this run are read after Join.
        download.Content = null;
        download.Completed = false;
        download.OutputFile = null;
        download.ErrorMessage = null;
        // The caller blocks on Join right away, so the call stays synchronous; the extra thread is
        // what allows an STA apartment on Windows.
        Thread thread = new Thread(new ThreadStart(download.Run));
        if (Environment.OSVersion.Platform == PlatformID.Win32NT)
            thread.SetApartmentState(ApartmentState.STA);
        thread.Start();
        thread.Join();
        // A non-null OutputFile means failure. When Completed is also true it becomes a
        // RenderException carrying OutputFile; otherwise a plain Exception, with any ErrorMessage
        // appended after a separator.
        if (download.OutputFile != null)
        {
            Trace.WriteLine(StringResolver.Decode(-75729279) + download.OutputFile);
            if (download.ErrorMessage != null)
                Trace.WriteLine(StringResolver.Decode(-75729232) + download.ErrorMessage);
            if (download.Completed)
                throw new RenderException(download.OutputFile);
            if (!string.IsNullOrEmpty(download.ErrorMessage))
                download.OutputFile = download.OutputFile + StringResolver.Decode(-75665965) + download.ErrorMessage;
            throw new Exception(download.OutputFile);
        }
        // When Collate() is false the converter layout is set to null first, so the layout
        // returned below is null too.
        if (!Collate())
            Converter((LayoutDocument)null);
        layout = Converter();
        watermark = Watermark();
        return download.Content;
    }

    /// <summary>
    /// Same flow as DownloadBytes, but it returns a System.Drawing.Image and does not reset or
    /// report an ErrorMessage.
    /// </summary>
    private System.Drawing.Image DownloadImage(string sourceUrl, string baseUrl, string footerHtml, bool ready)
    {
        ImageDownload download = new ImageDownload();
        download.Owner = this;
        download.SourceUrl = sourceUrl;
        download.BaseUrl = baseUrl;
        download.FooterHtml = footerHtml;
        download.Ready = ready;
        if (!download.Ready)
        {
            UriBuilder uriBuilder = new UriBuilder(download.SourceUrl);
            if (blockLocalFiles && uriBuilder.Uri.IsFile)
                throw new Exception(StringResolver.Decode(-75727763));
            download.SourceUrl = uriBuilder.Uri.ToString();
        }
        else if (blockLocalFiles && !string.IsNullOrEmpty(download.FooterHtml))
        {
            try
            {
                UriBuilder uriBuilder = new UriBuilder(download.FooterHtml);
                if (uriBuilder.Uri.IsFile)
                    throw new Exception(StringResolver.Decode(-75727763));
            }
            catch (UriFormatException)
            {
            }
        }
        label = StringResolver.Decode(-75632916);
        EnsureNativeFile(StringResolver.Decode(-75728616));
        if (!LongPathHelper.FileExists(Path.Combine(LongPathHelper.NormalizePath(ToolPath()), StringResolver.Decode(-75728582))))
        {
            string message = ResolveUrl(StringResolver.Decode(-75728616));
            Trace.TraceError(message);
            throw new Exception(message);
        }
        Trace.WriteLine(StringResolver.Decode(-75729320) + (download.SourceUrl ?? StringResolver.Decode(-75729181)));
        download.Image = null;
        download.Completed = false;
        download.OutputFile = null;
        Thread thread = new Thread(new ThreadStart(download.Run));
        if (Environment.OSVersion.Platform == PlatformID.Win32NT)
            thread.SetApartmentState(ApartmentState.STA);
        thread.Start();
        thread.Join();
        if (download.OutputFile != null)
        {
            Trace.WriteLine(StringResolver.Decode(-75729290) + download.OutputFile);
            if (download.Completed)
                throw new RenderException(download.OutputFile);
            throw new Exception(download.OutputFile);
        }
        return download.Image;
    }

    /// <summary>
    /// Makes up to 10 attempts and sleeps 100 ms before each, so about one second of waiting at
    /// most. A missing directory counts as success. After the tenth failure it returns quietly
    /// without throwing.
    /// </summary>
    private void DeleteDirectory(string directory)
    {
        bool retry = true;
        int attempt = 0;
        while (retry && attempt < 10)
        {
            Thread.Sleep(100);
            ++attempt;
            try
            {
                if (Directory.Exists(directory))
                    Directory.Delete(directory, true);
                retry = false;
            }
            catch (Exception ex)
            {
                Trace.WriteLine(StringResolver.Decode(-75728934) + attempt.ToString() + StringResolver.Decode(-75728902) + ex.Message + StringResolver.Decode(-75678977));
                retry = true;
            }
        }
    }

    /// <summary>
    /// Resets watermark, layout, flags, scale and colour space first, so a missing or empty file
    /// leaves a cleared state and not the previous run's values.
    /// </summary>
    private void LoadConfig(string path, int code)
    {
        Watermark(string.Empty);
        Converter(new LayoutDocument());
        IsLoaded(false);
        IsReady(false);
        Scale(0.0);
        SetColorSpace((ColorSpace)null);
        if (!System.IO.File.Exists(path))
        {
            // A missing file is an error only when code is non-zero; with code 0 the cleared state
            // is kept.
            if (code != 0)
                throw new System.Exception(StringResolver.Decode(-75730653) + code.ToString() + StringResolver.Decode(-75731222));
            return;
        }
        // The file is stored encrypted and must be decrypted with AesStringCipher before it can be
        // parsed as JSON.
        string json = AesStringCipher.Decrypt(System.IO.File.ReadAllBytes(path));
        if (string.IsNullOrEmpty(json) || json.Trim().Length == 0)
            return;
        JObject root;
        try
        {
            root = JObject.Parse(json);
        }
        catch (System.Exception ex)
        {
            System.Diagnostics.Trace.WriteLine(StringResolver.Decode(-75731325) + ex.Message);
            return;
        }
        string error = root.Value<string>((object)StringResolver.Decode(-75731289));
        // A non-empty error field still applies the annotations from the root before throwing, so
        // those side effects happen even on failure.
        if (!string.IsNullOrEmpty(error))
        {
            this.ApplyAnnotationsFromJson(root);
            throw new System.Exception(error);
        }
        JObject section = root.Value<JObject>((object)StringResolver.Decode(-75731277));
        if (section != null)
        {
            this.Converter().SetOffsetX(section.Value<int>((object)StringResolver.Decode(-75731389)));
            this.Converter().SetOffsetY(section.Value<int>((object)StringResolver.Decode(-75731370)));
            // With a fixed height, the Y offset is capped at imageSize.Height; for example, 1500
            // with a height of 1200 becomes 1200.
            if (this.HasFixedHeight() && this.Converter().GetOffsetY() > this.imageSize.Height)
                this.Converter().SetOffsetY(this.imageSize.Height);
            // The limits are read as doubles and truncated toward zero by the int cast, so 841.9
            // becomes 841.
            this.Converter().SetWidthLimit((int)section.Value<double>((object)StringResolver.Decode(-75729761)));
            this.Converter().SetHeightLimit((int)section.Value<double>((object)StringResolver.Decode(-75729748)));
            this.Converter().SetFirstText(section.Value<string>((object)StringResolver.Decode(-75731334)) ?? string.Empty);
            this.Converter().SetThirdText(section.Value<string>((object)StringResolver.Decode(-75731447)) ?? string.Empty);
            this.Converter().SetSecondText(section.Value<string>((object)StringResolver.Decode(-75731434)) ?? string.Empty);
            this.Converter().SetScale(section.Value<double>((object)StringResolver.Decode(-75731400)));
            // A missing or null flag becomes false through GetValueOrDefault.
            this.IsLoaded(section.Value<bool?>((object)StringResolver.Decode(-75729437)).GetValueOrDefault());
            this.IsReady(section.Value<bool?>((object)StringResolver.Decode(-75729526)).GetValueOrDefault());
            // The scale value is used only when CheckReady() is true; otherwise it stays 0.0.
            this.Scale(this.CheckReady() ? section.Value<double?>((object)StringResolver.Decode(-75730994)).GetValueOrDefault() : 0.0);
            this.ApplyRangeFromJson(section);
        }
        // The array is optional; when it is absent the annotations are not replaced, but
        // ApplyAnnotationsFromJson still runs on the root.
        JArray jarray = root.Value<JArray>((object)StringResolver.Decode(-75730992));
        if (jarray != null)
            this.Annotations(jarray);
        this.ApplyAnnotationsFromJson(root);
    }
}
