// Stand-in for SelectPdf's document managers: security (passwords, permissions, signing),
// portfolios (embedded files) and the resize manager, over PDFsharp.
using System;
using System.Collections.Generic;
using System.IO;
using System.Security.Cryptography.X509Certificates;
using PdfSharp.Pdf;
using PdfSharp.Pdf.Advanced;
using PdfSharp.Pdf.Signatures;

namespace SelectPdf
{
    public class PdfManager
    {
        internal PdfDocument Document;

        public void Load(string fileName) => Document = new PdfDocument(fileName);

        public void Load(string fileName, string password) => Document = new PdfDocument(fileName, password);

        /// <summary>Works on a copy of the document as it stands.</summary>
        public void Load(PdfDocument document) => Document = new PdfDocument(document.Write(false), null);

        /// <summary>The document is already open, so the password is not needed.</summary>
        public void Load(PdfDocument document, string password) => Load(document);

        public virtual void Save(string fileName) => Document.Save(fileName);

        public void Close() => Document.Close();
    }

    public class PdfSecurityManager : PdfManager
    {
        X509Certificate2 certificate;

        public PdfEncryptionAlgorithm EncryptionAlgorithm { get; set; } = PdfEncryptionAlgorithm.RC4;
        public PdfEncryptionKeySize EncryptionKeySize { get; set; } = PdfEncryptionKeySize.Bit128;
        public string OwnerPassword { get; set; }
        public string UserPassword { get; set; }
        public bool CanAssembleDocument { get; set; } = true;
        public bool CanCopyContent { get; set; } = true;
        public bool CanEditAnnotations { get; set; } = true;
        public bool CanEditContent { get; set; } = true;
        public bool CanFillFields { get; set; } = true;
        public bool CanPrint { get; set; } = true;
        public bool CanFullQualityPrint { get; set; } = true;

        /// <summary>Kept only: PDFsharp sets no separate permission for accessibility copying.</summary>
        public bool CanAccessibilityCopyContent { get; set; } = true;

        /// <summary>Signs the document when it is saved; a wrong certificate password throws here.</summary>
        public void Sign(string certificateFileName, string certificatePassword) =>
            certificate = new X509Certificate2(certificateFileName, certificatePassword, X509KeyStorageFlags.Exportable);

        public override void Save(string fileName)
        {
            Document.OwnerPassword = Protect(Document.Pdf, OwnerPassword, UserPassword, CanAssembleDocument, CanCopyContent, CanEditAnnotations, CanEditContent, CanFillFields, CanPrint, CanFullQualityPrint);
            if (Document.OwnerPassword != null)
            {
                var handler = Document.Pdf.SecurityHandler;
                if (EncryptionKeySize == PdfEncryptionKeySize.Bit256)
                    handler.SetEncryptionToV5(true);
                else if (EncryptionAlgorithm == PdfEncryptionAlgorithm.AES)
                    handler.SetEncryptionToV4UsingAES(true);
                else if (EncryptionKeySize == PdfEncryptionKeySize.Bit40)
                    handler.SetEncryptionToV1();
                else
                    handler.SetEncryptionToV2With128Bits();
            }
            if (certificate != null)
                DigitalSignatureHandler.ForDocument(Document.Pdf, new PdfSharpDefaultSigner(certificate, PdfMessageDigestType.SHA256, null), new DigitalSignatureOptions());
            base.Save(fileName);
        }

        /// <summary>
        /// Sets passwords and permissions; a restriction without an owner password gets a random one.
        /// Returns the owner password, or null (the document left unencrypted) when there is nothing to protect.
        /// </summary>
        internal static string Protect(PdfSharp.Pdf.PdfDocument pdf, string owner, string user, bool assemble, bool copy, bool annotations, bool edit, bool fill, bool print, bool fullQualityPrint)
        {
            if (string.IsNullOrEmpty(owner) && string.IsNullOrEmpty(user) && assemble && copy && annotations && edit && fill && print && fullQualityPrint)
                return null;
            var settings = pdf.SecuritySettings;
            settings.OwnerPassword = owner = string.IsNullOrEmpty(owner) ? Guid.NewGuid().ToString("N") : owner;
            if (!string.IsNullOrEmpty(user))
                settings.UserPassword = user;
            settings.PermitAssembleDocument = assemble;
            settings.PermitExtractContent = copy;
            settings.PermitAnnotations = annotations;
            settings.PermitModifyDocument = edit;
            settings.PermitFormsFill = fill;
            settings.PermitPrint = print;
            settings.PermitFullQualityPrint = fullQualityPrint;
            return owner;
        }
    }

    public class PdfResizeManager : PdfManager
    {
        /// <summary>A new document holding the pages (without bookmarks or embedded files).</summary>
        public PdfDocument GetDocument()
        {
            var document = new PdfDocument();
            document.Append(Document);
            return document;
        }
    }

    public class PdfPortfolioManager : PdfManager
    {
        PdfPortfolioFilesCollection files;

        /// <summary>The files embedded in the loaded document, then those added.</summary>
        public PdfPortfolioFilesCollection Files => files ?? (files = new PdfPortfolioFilesCollection(ReadEmbeddedFiles()));

        /// <summary>Details, the only view the callers ask for, is the one written.</summary>
        public PdfPortfolioViewMode ViewMode { get; set; }

        /// <summary>Embeds the added files and makes the document a portfolio.</summary>
        public override void Save(string fileName)
        {
            var pdf = Document.Pdf;
            foreach (var file in Files.Added)
            {
                pdf.AddEmbeddedFile(file.Name, new MemoryStream(file.Content));
                if (file.Description != null)
                    foreach (var (name, specification) in EmbeddedFiles(pdf))
                        if (name == file.Name && !specification.Elements.ContainsKey("/Desc"))
                            specification.Elements.SetString("/Desc", file.Description);
            }
            Files.Added.Clear();
            if (Files.Count > 0)
                pdf.Internals.Catalog.Elements["/Collection"] = new PdfDictionary(pdf) { Elements = { ["/Type"] = new PdfName("/Collection"), ["/View"] = new PdfName("/D") } };
            base.Save(fileName);
        }

        List<PdfPortfolioFile> ReadEmbeddedFiles()
        {
            var list = new List<PdfPortfolioFile>();
            foreach (var (name, specification) in EmbeddedFiles(Document.Pdf))
            {
                var stream = Resolve(specification.Elements.GetDictionary("/EF")?.Elements["/F"]);
                if (stream?.Stream != null)
                    list.Add(new PdfPortfolioFile(specification.Elements.GetString("/UF") is string unicode && unicode != "" ? unicode : name, specification.Elements.GetString("/Desc"), stream.Stream.UnfilteredValue));
            }
            return list;
        }

        /// <summary>The (name, file specification) pairs of the document's EmbeddedFiles name tree.</summary>
        static IEnumerable<(string, PdfDictionary)> EmbeddedFiles(PdfSharp.Pdf.PdfDocument pdf)
        {
            var pending = new Stack<PdfDictionary>();
            var root = pdf.Internals.Catalog.Elements.GetDictionary("/Names")?.Elements.GetDictionary("/EmbeddedFiles");
            if (root != null)
                pending.Push(root);
            while (pending.Count > 0)
            {
                var node = pending.Pop();
                var kids = node.Elements.GetArray("/Kids");
                if (kids != null)
                    foreach (var kid in kids.Elements)
                        pending.Push(Resolve(kid));
                var names = node.Elements.GetArray("/Names");
                if (names != null)
                    for (var i = 0; i + 1 < names.Elements.Count; i += 2)
                        yield return (names.Elements.GetString(i), Resolve(names.Elements[i + 1]));
            }
        }

        static PdfDictionary Resolve(PdfItem item) => (item as PdfReference)?.Value as PdfDictionary ?? item as PdfDictionary;
    }

    public class PdfPortfolioFile
    {
        public PdfPortfolioFile(string fileName) : this(Path.GetFileName(fileName), null, File.ReadAllBytes(fileName))
        {
        }

        internal PdfPortfolioFile(string name, string description, byte[] content)
        {
            Name = name;
            Description = description;
            Content = content;
        }

        public string Name { get; set; }
        public string Description { get; set; }
        public byte[] Content { get; }
    }

    public class PdfPortfolioFilesCollection
    {
        readonly List<PdfPortfolioFile> files;
        internal readonly List<PdfPortfolioFile> Added = new List<PdfPortfolioFile>();

        /// <summary>
        /// The files the document holds are written again with those added: PDFsharp puts a new
        /// EmbeddedFiles tree in place of the one it loaded.
        /// </summary>
        internal PdfPortfolioFilesCollection(List<PdfPortfolioFile> files) => Added.AddRange(this.files = files);

        public int Count => files.Count;

        public PdfPortfolioFile this[int index] => files[index];

        public void Add(PdfPortfolioFile file)
        {
            files.Add(file);
            Added.Add(file);
        }
    }
}
