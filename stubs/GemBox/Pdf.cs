// Stand-in for GemBox.Pdf: documents, pages, load and save options, embedded files, outlines and
// page images. PDFsharp edits and writes the files, PdfPig reads their content, qpdf decrypts an
// encrypted file on load and gives it back its encryption on save, pdftoppm renders pages.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using GemBox.Pdf.Content;
using GemBox.Pdf.Forms;
using GemBox.Pdf.Security;
using PdfSharp.Drawing;
using PdfSharp.Pdf.IO;
using PS = PdfSharp.Pdf;

namespace GemBox.Pdf
{
    public static class ComponentInfo
    {
        public static void SetLicense(string serialKey) => Tools.LicenseKeys["GemBox.Pdf"] = serialKey;
    }

    public sealed class PdfDocument : IDisposable
    {
        internal PS.PdfDocument Inner;
        internal readonly List<PdfPage> PageList = new List<PdfPage>();
        internal readonly List<Action> PendingDrawings = new List<Action>();
        internal bool Changed = true;
        private byte[] plainBytes;
        private PS.PdfDocument importCopy;
        private UglyToad.PdfPig.PdfDocument reader;
        private string loadedPath;
        private PdfPageMode pageMode;

        public PdfDocument()
        {
            FontConfigResolver.Install();
            Inner = new PS.PdfDocument();
            Pages = new PdfPages(this);
            Form = new PdfInteractiveForm(this);
            EmbeddedFiles = new PdfEmbeddedFiles(this);
            SaveOptions = new PdfSaveOptions();
        }

        public PdfPages Pages { get; }
        public PdfInteractiveForm Form { get; }
        public PdfEmbeddedFiles EmbeddedFiles { get; }
        public PdfSaveOptions SaveOptions { get; }
        public PdfOutlineCollection Outlines => new PdfOutlineCollection(this, Inner.Internals.Catalog.Elements.GetDictionary("/Outlines"));

        public PdfPageMode PageMode
        {
            get => pageMode;
            set
            {
                pageMode = value;
                Inner.PageMode = PS.PdfPageMode.UseAttachments;
                Changed = true;
            }
        }

        public static PdfDocument Load(string path)
        {
            return Load(path, new PdfLoadOptions());
        }

        public static PdfDocument Load(string path, PdfLoadOptions options)
        {
            var bytes = File.ReadAllBytes(path);
            var document = new PdfDocument { loadedPath = Path.GetFullPath(path) };
            if (Tools.QpdfIsEncrypted(bytes))
            {
                var password = "";
                var plain = Tools.QpdfDecrypt(bytes, password);
                if (plain == null)
                {
                    var request = new LoadingEncryptedEventArgs(bytes);
                    options.RaiseLoadingEncrypted(request);
                    plain = request.Plain;
                    password = request.Password;
                }
                if (plain == null) throw new InvalidPdfPasswordException("The password is missing or incorrect: " + Path.GetFileName(path));
                document.SaveOptions.Encryption = new PdfPasswordEncryption(bytes, password);
                bytes = plain;
            }
            document.Open(bytes);
            return document;
        }

        private void Open(byte[] bytes)
        {
            Inner = PdfReader.Open(new MemoryStream(bytes), PdfDocumentOpenMode.Modify);
            plainBytes = bytes;
            importCopy = null;
            reader = null;
            Changed = false;
            for (var index = 0; index < Inner.PageCount; index++)
            {
                if (index < PageList.Count) PageList[index].Inner = Inner.Pages[index];
                else PageList.Add(new PdfPage(this, Inner.Pages[index]));
            }
        }

        /// <summary>The document as it stands, unencrypted; the working copy is reopened from it.</summary>
        internal byte[] Plain()
        {
            if (!Changed && plainBytes != null) return plainBytes;
            foreach (var draw in PendingDrawings) draw();
            PendingDrawings.Clear();
            var stream = new MemoryStream();
            Inner.Save(stream, false);
            Open(stream.ToArray());
            return plainBytes;
        }

        /// <summary>PDFsharp copies pages only out of a document opened for import.</summary>
        internal PS.PdfDocument ImportCopy()
        {
            var bytes = Plain();
            return importCopy ?? (importCopy = PdfReader.Open(new MemoryStream(bytes), PdfDocumentOpenMode.Import));
        }

        internal UglyToad.PdfPig.PdfDocument Reader()
        {
            var bytes = Plain();
            return reader ?? (reader = UglyToad.PdfPig.PdfDocument.Open(bytes));
        }

        public void Save()
        {
            if (loadedPath == null) throw new InvalidOperationException("The document was not loaded from a file.");
            Save(loadedPath, SaveOptions);
        }

        public void Save(string path)
        {
            Save(path, SaveOptions);
        }

        public void Save(string path, PdfSaveOptions options)
        {
            var bytes = Plain();
            var signature = Form.TakeSignature();
            var encryption = options.Encryption as PdfPasswordEncryption;
            var loaded = encryption?.Source != null ? encryption : null;
            if ((encryption != null && loaded == null) || signature != null)
            {
                var output = PdfReader.Open(new MemoryStream(bytes), PdfDocumentOpenMode.Modify);
                if (loaded == null) encryption?.Apply(output);
                signature?.Apply(output);
                var stream = new MemoryStream();
                output.Save(stream, false);
                bytes = stream.ToArray();
            }
            if (loaded != null) bytes = Tools.QpdfCopyEncryption(bytes, loaded.Source, loaded.SourcePassword);
            File.WriteAllBytes(path, bytes);
        }

        /// <summary>Renders one page with pdftoppm and writes it in the format the options ask for.</summary>
        public void Save(string path, ImageSaveOptions options)
        {
            var bytes = Plain();
            var folder = Tools.NewTempFolder();
            try
            {
                var pdf = Path.Combine(folder, "document.pdf");
                File.WriteAllBytes(pdf, bytes);
                var page = options.PageNumber + 1;
                var arguments = "-png -singlefile -f " + page + " -l " + page + " -rx " + options.DpiX + " -ry " + options.DpiY
                    + (options.Width > 0 ? " -scale-to-x " + options.Width + " -scale-to-y -1" : "")
                    + " " + Tools.Quote(pdf) + " " + Tools.Quote(Path.Combine(folder, "page"));
                if (Tools.Run("pdftoppm", arguments, out var log) != 0) throw new InvalidOperationException("pdftoppm: " + log);
                using (var image = new Bitmap(Path.Combine(folder, "page.png"))) options.Write(image, path);
            }
            finally { Tools.DeleteFolder(folder); }
        }

        public void Close()
        {
            Inner?.Dispose();
            importCopy?.Dispose();
            reader?.Dispose();
            Inner = null;
        }

        public void Dispose()
        {
            Close();
        }
    }

    public sealed class PdfPages : IEnumerable<PdfPage>
    {
        private readonly PdfDocument document;

        internal PdfPages(PdfDocument document)
        {
            this.document = document;
            Kids = new PdfPageKids(document);
        }

        public int Count => document.PageList.Count;
        public PdfPage this[int index] => document.PageList[index];
        public PdfPageKids Kids { get; }

        public PdfPage Add()
        {
            var page = new PdfPage(document, document.Inner.AddPage());
            document.PageList.Add(page);
            document.Changed = true;
            return page;
        }

        public IEnumerator<PdfPage> GetEnumerator() => document.PageList.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public sealed class PdfPageKids
    {
        private readonly PdfDocument document;

        internal PdfPageKids(PdfDocument document)
        {
            this.document = document;
        }

        /// <summary>Appends a copy of a page of another document.</summary>
        public PdfPage AddClone(PdfPage page)
        {
            var source = page.Document.ImportCopy();
            var copy = new PdfPage(document, document.Inner.AddPage(source.Pages[page.Document.PageList.IndexOf(page)]));
            document.PageList.Add(copy);
            document.Changed = true;
            return copy;
        }
    }

    public sealed class PdfPage
    {
        internal readonly PdfDocument Document;
        internal PS.PdfPage Inner;

        internal PdfPage(PdfDocument document, PS.PdfPage inner)
        {
            Document = document;
            Inner = inner;
            Content = new PdfContent(this);
        }

        public PdfContent Content { get; }

        public PdfRectangle CropBox
        {
            get
            {
                var box = Inner.Elements.ContainsKey("/CropBox") ? Inner.CropBox : Inner.MediaBox;
                return new PdfRectangle(box.X1, box.Y1, box.X2, box.Y2);
            }
        }

        private bool Turned => Inner.Rotate % 180 != 0;

        /// <summary>The visible size: the crop box, turned with the page.</summary>
        public PdfSize Size => Turned ? new PdfSize(CropBox.Height, CropBox.Width) : new PdfSize(CropBox.Width, CropBox.Height);

        /// <summary>From the content's coordinates to the visible page's (crop box at the origin, page rotation applied).</summary>
        public PdfMatrix Transform
        {
            get
            {
                var box = CropBox;
                switch ((Inner.Rotate % 360 + 360) % 360)
                {
                    case 90: return new PdfMatrix(0, -1, 1, 0, -box.Bottom, box.Width + box.Left);
                    case 180: return new PdfMatrix(-1, 0, 0, -1, box.Width + box.Left, box.Height + box.Bottom);
                    case 270: return new PdfMatrix(0, 1, -1, 0, box.Height + box.Bottom, -box.Left);
                    default: return new PdfMatrix(1, 0, 0, 1, -box.Left, -box.Bottom);
                }
            }
        }
    }

    public enum PdfPageMode
    {
        UseAttachments
    }

    public struct PdfPoint
    {
        internal readonly double X, Y;

        public PdfPoint(double x, double y)
        {
            X = x;
            Y = y;
        }
    }

    public struct PdfSize
    {
        internal PdfSize(double width, double height)
        {
            Width = width;
            Height = height;
        }

        public double Width { get; }
        public double Height { get; }
    }

    public struct PdfRectangle
    {
        internal readonly double Left, Bottom, Right;

        internal PdfRectangle(double left, double bottom, double right, double top)
        {
            Left = left;
            Bottom = bottom;
            Right = right;
            Top = top;
        }

        public double Top { get; }
        public double Width => Right - Left;
        public double Height => Top - Bottom;
    }

    public struct PdfQuad
    {
        internal PdfPoint[] Corners;

        public PdfQuad(PdfPoint point0, PdfPoint point1, PdfPoint point2, PdfPoint point3)
        {
            Corners = new[] { point0, point1, point2, point3 };
        }

        public double Left => Corners.Min(point => point.X);
        public double Right => Corners.Max(point => point.X);
        public double Bottom => Corners.Min(point => point.Y);
        public double Top => Corners.Max(point => point.Y);
    }

    /// <summary>An affine transform in PDF coordinates; Translate, Rotate and Scale act before the transform it holds.</summary>
    public struct PdfMatrix
    {
        private XMatrix value;
        private bool set;

        internal PdfMatrix(double m11, double m12, double m21, double m22, double offsetX, double offsetY)
        {
            value = new XMatrix(m11, m12, m21, m22, offsetX, offsetY);
            set = true;
        }

        internal XMatrix Value => set ? value : XMatrix.Identity;

        public void Invert()
        {
            value = Value;
            value.Invert();
            set = true;
        }

        public void Translate(double offsetX, double offsetY)
        {
            value = Value;
            value.TranslatePrepend(offsetX, offsetY);
            set = true;
        }

        public void Rotate(double angle, double centerX, double centerY)
        {
            value = Value;
            value.RotateAtPrepend(angle, new XPoint(centerX, centerY));
            set = true;
        }

        public void Scale(double scaleX, double scaleY, double centerX, double centerY)
        {
            value = Value;
            value.ScaleAtPrepend(scaleX, scaleY, centerX, centerY);
            set = true;
        }

        public void Transform(ref PdfQuad quad)
        {
            var matrix = Value;
            quad.Corners = quad.Corners.Select(corner =>
            {
                var point = matrix.Transform(new XPoint(corner.X, corner.Y));
                return new PdfPoint(point.X, point.Y);
            }).ToArray();
        }
    }

    public sealed class PdfLoadOptions
    {
        public bool AuthorizationOnDocumentOpen { get; set; }
        public bool ReadOnly { get; set; }
        public event EventHandler<LoadingEncryptedEventArgs> LoadingEncrypted;

        internal void RaiseLoadingEncrypted(LoadingEncryptedEventArgs request)
        {
            LoadingEncrypted?.Invoke(this, request);
        }
    }

    public sealed class LoadingEncryptedEventArgs : EventArgs
    {
        private readonly byte[] source;

        internal LoadingEncryptedEventArgs(byte[] source)
        {
            this.source = source;
        }

        internal byte[] Plain { get; private set; }
        internal string Password { get; private set; }

        /// <summary>True when the password opens the document.</summary>
        public bool SetPassword(string password)
        {
            var plain = Tools.QpdfDecrypt(source, password ?? "");
            if (plain == null) return false;
            Plain = plain;
            Password = password;
            return true;
        }
    }

    public sealed class PdfSaveOptions
    {
        public bool CloseInput { get; set; }
        public bool CloseOutput { get; set; }
        public PdfEncryption Encryption { get; set; }

        public PdfPasswordEncryption SetPasswordEncryption()
        {
            var encryption = new PdfPasswordEncryption();
            Encryption = encryption;
            return encryption;
        }
    }

    public enum ImageSaveFormat
    {
        Png,
        Jpeg,
        Bmp,
        Gif,
        Tiff
    }

    public sealed class ImageSaveOptions
    {
        public ImageSaveOptions()
        {
        }

        public ImageSaveOptions(ImageSaveFormat format)
        {
            Format = format;
        }

        public ImageSaveFormat Format { get; set; }
        public int PageNumber { get; set; }
        public double DpiX { get; set; } = 96;
        public double DpiY { get; set; } = 96;
        public int Width { get; set; }

        internal void Write(Bitmap image, string path)
        {
            image.SetResolution((float)DpiX, (float)DpiY);
            var formats = new[] { ImageFormat.Png, ImageFormat.Jpeg, ImageFormat.Bmp, ImageFormat.Gif, ImageFormat.Tiff };
            // Through a stream: Mono's GDI+ takes a file name as given, without MONO_IOMAP's "\" mapping.
            using (var stream = File.Create(path)) image.Save(stream, formats[(int)Format]);
        }
    }

    public sealed class PdfEmbeddedFiles : IEnumerable<KeyValuePair<string, PdfFileSpecification>>
    {
        private readonly PdfDocument document;

        internal PdfEmbeddedFiles(PdfDocument document)
        {
            this.document = document;
        }

        private PS.PdfDictionary Names => document.Inner.Internals.Catalog.Elements.GetDictionary("/Names");

        /// <summary>The entries of the /EmbeddedFiles name tree, in the file's order.</summary>
        private List<KeyValuePair<string, PdfFileSpecification>> Entries()
        {
            var entries = new List<KeyValuePair<string, PdfFileSpecification>>();
            Collect(Names?.Elements.GetDictionary("/EmbeddedFiles"), entries);
            return entries;
        }

        private void Collect(PS.PdfDictionary node, List<KeyValuePair<string, PdfFileSpecification>> entries)
        {
            if (node == null) return;
            var names = node.Elements.GetArray("/Names");
            for (var index = 0; names != null && index + 1 < names.Elements.Count; index += 2)
                if (Resolve(names.Elements[index + 1]) is PS.PdfDictionary specification)
                    entries.Add(new KeyValuePair<string, PdfFileSpecification>((Resolve(names.Elements[index]) as PS.PdfString)?.Value, new PdfFileSpecification(document, specification)));
            var kids = node.Elements.GetArray("/Kids");
            if (kids != null) foreach (var kid in kids.Elements) Collect(Resolve(kid) as PS.PdfDictionary, entries);
        }

        internal static PS.PdfItem Resolve(PS.PdfItem item)
        {
            return item is PS.Advanced.PdfReference reference ? reference.Value : item;
        }

        /// <summary>Writes the entries back as one flat name tree, sorted by name as the format asks.</summary>
        private void Write(List<KeyValuePair<string, PdfFileSpecification>> entries)
        {
            var catalog = document.Inner.Internals.Catalog;
            var names = Names;
            if (names == null)
            {
                names = new PS.PdfDictionary(document.Inner);
                catalog.Elements["/Names"] = names;
            }
            var array = new PS.PdfArray(document.Inner);
            foreach (var entry in entries.OrderBy(entry => entry.Key, StringComparer.Ordinal))
            {
                array.Elements.Add(new PS.PdfString(entry.Key, PS.PdfStringEncoding.Unicode));
                array.Elements.Add(entry.Value.Inner.Reference);
            }
            var tree = new PS.PdfDictionary(document.Inner);
            tree.Elements["/Names"] = array;
            names.Elements["/EmbeddedFiles"] = tree;
            document.Changed = true;
        }

        public int Count => Entries().Count;

        public KeyValuePair<string, PdfFileSpecification> Add(string fileName)
        {
            var data = File.ReadAllBytes(fileName);
            var name = Path.GetFileName(fileName);
            var pdf = document.Inner;
            var file = new PS.PdfDictionary(pdf);
            file.Elements.SetName("/Type", "/EmbeddedFile");
            var parameters = new PS.PdfDictionary(pdf);
            parameters.Elements.SetInteger("/Size", data.Length);
            file.Elements["/Params"] = parameters;
            file.CreateStream(data);
            pdf.Internals.AddObject(file);
            var streams = new PS.PdfDictionary(pdf);
            streams.Elements.SetReference("/F", file);
            var specification = new PS.PdfDictionary(pdf);
            specification.Elements.SetName("/Type", "/Filespec");
            specification.Elements["/F"] = new PS.PdfString(name, PS.PdfStringEncoding.Unicode);
            specification.Elements["/UF"] = new PS.PdfString(name, PS.PdfStringEncoding.Unicode);
            specification.Elements["/EF"] = streams;
            pdf.Internals.AddObject(specification);
            var entries = Entries();
            var key = name;
            for (var number = 2; entries.Any(entry => entry.Key == key); number++) key = name + " (" + number + ")";
            var added = new KeyValuePair<string, PdfFileSpecification>(key, new PdfFileSpecification(document, specification));
            entries.Add(added);
            Write(entries);
            return added;
        }

        public void RemoveAt(int index)
        {
            var entries = Entries();
            entries.RemoveAt(index);
            Write(entries);
        }

        public IEnumerator<KeyValuePair<string, PdfFileSpecification>> GetEnumerator() => Entries().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public sealed class PdfFileSpecification
    {
        private readonly PdfDocument document;
        internal readonly PS.PdfDictionary Inner;

        internal PdfFileSpecification(PdfDocument document, PS.PdfDictionary inner)
        {
            this.document = document;
            Inner = inner;
        }

        public string Name => Inner.Elements.GetString(Inner.Elements.ContainsKey("/UF") ? "/UF" : "/F");

        public string Description
        {
            get => Inner.Elements.GetString("/Desc");
            set
            {
                Inner.Elements["/Desc"] = new PS.PdfString(value ?? "", PS.PdfStringEncoding.Unicode);
                document.Changed = true;
            }
        }

        public PdfEmbeddedFile EmbeddedFile
        {
            get
            {
                var file = PdfEmbeddedFiles.Resolve(Inner.Elements.GetDictionary("/EF")?.Elements["/F"]) as PS.PdfDictionary;
                return file == null ? null : new PdfEmbeddedFile(file);
            }
        }
    }

    public sealed class PdfEmbeddedFile
    {
        private readonly PS.PdfDictionary inner;

        internal PdfEmbeddedFile(PS.PdfDictionary inner)
        {
            this.inner = inner;
        }

        private byte[] Data => inner.Stream.UnfilteredValue;

        public long? Size => inner.Elements.GetDictionary("/Params")?.Elements.GetInteger("/Size") is int size && size > 0 ? size : Data.Length;

        public Stream OpenRead()
        {
            return new MemoryStream(Data, false);
        }
    }

    public sealed class PdfOutlineCollection : IEnumerable<PdfOutline>
    {
        private readonly List<PdfOutline> outlines = new List<PdfOutline>();

        internal PdfOutlineCollection(PdfDocument document, PS.PdfDictionary parent)
        {
            var seen = new HashSet<PS.PdfDictionary>();
            for (var item = parent?.Elements.GetDictionary("/First"); item != null && seen.Add(item); item = item.Elements.GetDictionary("/Next"))
                outlines.Add(new PdfOutline(document, item));
        }

        public int Count => outlines.Count;
        public PdfOutline this[int index] => outlines[index];

        public IEnumerator<PdfOutline> GetEnumerator() => outlines.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public sealed class PdfOutline
    {
        private readonly PdfDocument document;
        private readonly PS.PdfDictionary inner;

        internal PdfOutline(PdfDocument document, PS.PdfDictionary inner)
        {
            this.document = document;
            this.inner = inner;
        }

        public string Title => inner.Elements.GetString("/Title");
        public PdfOutlineCollection Outlines => new PdfOutlineCollection(document, inner);

        /// <summary>The page of the outline's destination: its /Dest array, or the /D array of its GoTo action.</summary>
        public PdfDestination Destination
        {
            get
            {
                var target = PdfEmbeddedFiles.Resolve(inner.Elements["/Dest"]) ?? PdfEmbeddedFiles.Resolve(inner.Elements.GetDictionary("/A")?.Elements["/D"]);
                var page = (target as PS.PdfArray)?.Elements.Count > 0 ? PdfEmbeddedFiles.Resolve(((PS.PdfArray)target).Elements[0]) : null;
                return new PdfDestination(document.PageList.FirstOrDefault(candidate => ReferenceEquals(candidate.Inner, page) || candidate.Inner.Reference?.Value == page));
            }
        }
    }

    public sealed class PdfDestination
    {
        internal PdfDestination(PdfPage page)
        {
            Page = page;
        }

        public PdfPage Page { get; }
    }
}
