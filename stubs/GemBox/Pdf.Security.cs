// Stand-in for GemBox.Pdf.Security, .Forms and .Annotations: password encryption and permissions
// through PDFsharp, form fields read from the file's AcroForm, and digital signatures from a .pfx
// file: PDFsharp's signature handler with a CMS signature made by BouncyCastle.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using GemBox.Pdf.Annotations;
using GemBox.Pdf.Content;
using GemBox.Pdf.Security;
using Org.BouncyCastle.Cms;
using Org.BouncyCastle.Pkcs;
using Org.BouncyCastle.Utilities.Collections;
using Org.BouncyCastle.X509;
using PdfSharp.Drawing;
using PdfSharp.Pdf.Annotations;
using PdfSharp.Pdf.Signatures;
using PS = PdfSharp.Pdf;

namespace GemBox.Pdf.Security
{
    public abstract class PdfEncryption
    {
    }

    public enum PdfEncryptionAlgorithm
    {
        Rc4,
        Aes
    }

    public sealed class PdfEncryptionLevel
    {
        internal readonly PdfEncryptionAlgorithm Algorithm;
        internal readonly int KeyLength;

        public PdfEncryptionLevel(PdfEncryptionAlgorithm algorithm, int keyLength)
        {
            Algorithm = algorithm;
            KeyLength = keyLength;
        }
    }

    /// <summary>What is encrypted besides the strings and streams of the content (bit 4).</summary>
    [Flags]
    public enum PdfEncryptionOptions
    {
        EmbeddedFiles = 1,
        Metadata = 2,
        All = 7
    }

    [Flags]
    public enum PdfUserAccessPermissions
    {
        Printing = 1,
        ModifyingContents = 2,
        ExtractingContent = 4,
        AnnotatingAndFormFilling = 8,
        FillingFormFields = 16,
        AccessibilitySupport = 32,
        AssemblyDocument = 64,
        GoodQualityPrinting = 128
    }

    public sealed class PdfPasswordEncryption : PdfEncryption
    {
        internal PdfPasswordEncryption()
        {
        }

        /// <summary>The encryption a loaded file had, with its permissions; qpdf gives it back when the file is saved.</summary>
        internal PdfPasswordEncryption(byte[] source, string password)
        {
            Source = source;
            SourcePassword = password;
            Permissions = Tools.QpdfPermissions(source, password);
        }

        internal readonly byte[] Source;
        internal readonly string SourcePassword;

        public string DocumentOpenPassword { get; set; }
        public string PermissionsPassword { get; set; }
        public PdfUserAccessPermissions Permissions { get; set; } = (PdfUserAccessPermissions)255;
        public PdfEncryptionLevel EncryptionLevel { get; set; }
        public PdfEncryptionOptions Options { get; set; } = PdfEncryptionOptions.All;

        /// <summary>
        /// Sets PDFsharp's passwords, permissions and algorithm. PDFsharp has no switch for the
        /// accessibility permission, so AccessibilitySupport is left to it.
        /// </summary>
        internal void Apply(PS.PdfDocument document)
        {
            var security = document.SecuritySettings;
            security.UserPassword = DocumentOpenPassword ?? "";
            security.OwnerPassword = PermissionsPassword ?? "";
            security.PermitPrint = Permissions.HasFlag(PdfUserAccessPermissions.Printing);
            security.PermitFullQualityPrint = Permissions.HasFlag(PdfUserAccessPermissions.GoodQualityPrinting);
            security.PermitModifyDocument = Permissions.HasFlag(PdfUserAccessPermissions.ModifyingContents);
            security.PermitExtractContent = Permissions.HasFlag(PdfUserAccessPermissions.ExtractingContent);
            security.PermitAnnotations = Permissions.HasFlag(PdfUserAccessPermissions.AnnotatingAndFormFilling);
            security.PermitFormsFill = Permissions.HasFlag(PdfUserAccessPermissions.FillingFormFields);
            security.PermitAssembleDocument = Permissions.HasFlag(PdfUserAccessPermissions.AssemblyDocument);
            var handler = document.SecurityHandler;
            var content = (Options & (PdfEncryptionOptions)4) != 0 || !Options.HasFlag(PdfEncryptionOptions.EmbeddedFiles);
            var metadata = content && Options.HasFlag(PdfEncryptionOptions.Metadata);
            var level = EncryptionLevel ?? new PdfEncryptionLevel(PdfEncryptionAlgorithm.Aes, 128);
            if (level.Algorithm == PdfEncryptionAlgorithm.Rc4)
            {
                if (level.KeyLength <= 40) handler.SetEncryptionToV1();
                else if (metadata) handler.SetEncryptionToV2With128Bits();
                else handler.SetEncryptionToV4UsingRC4(false);
            }
            else if (level.KeyLength > 128) handler.SetEncryptionToV5(metadata);
            else handler.SetEncryptionToV4UsingAES(metadata);
            if (!content && level.Algorithm == PdfEncryptionAlgorithm.Aes) handler.EncryptEmbeddedFileStreamsOnly();
        }
    }

    public sealed class InvalidPdfPasswordException : Exception
    {
        internal InvalidPdfPasswordException(string message) : base(message)
        {
        }
    }

    /// <summary>A private key and its certificates, read from a .pfx (PKCS #12) file.</summary>
    public sealed class PdfDigitalId
    {
        internal readonly Org.BouncyCastle.Crypto.AsymmetricKeyParameter Key;
        internal readonly X509Certificate[] Chain;

        public PdfDigitalId(string fileName, string password)
        {
            var store = new Pkcs12StoreBuilder().Build();
            using (var stream = File.OpenRead(fileName)) store.Load(stream, (password ?? "").ToCharArray());
            var alias = store.Aliases.First(store.IsKeyEntry);
            Key = store.GetKey(alias).Key;
            Chain = store.GetCertificateChain(alias).Select(entry => entry.Certificate).ToArray();
        }
    }

    public sealed class PdfCertificate
    {
        internal readonly X509Certificate Inner;

        public PdfCertificate(string fileName)
        {
            Inner = new X509CertificateParser().ReadCertificate(File.ReadAllBytes(fileName));
        }
    }

    public sealed class PdfSignatureValidationInfo
    {
        internal readonly IEnumerable<PdfCertificate> Certificates;
        internal readonly IEnumerable<byte[]> CertificateRevocationLists;

        /// <summary>Certificates and revocation lists go into the signature; OCSP responses are not taken.</summary>
        public PdfSignatureValidationInfo(IEnumerable<PdfCertificate> certificates, IEnumerable<byte[]> ocspResponses, IEnumerable<byte[]> certificateRevocationLists)
        {
            Certificates = certificates ?? Enumerable.Empty<PdfCertificate>();
            CertificateRevocationLists = certificateRevocationLists ?? Enumerable.Empty<byte[]>();
        }
    }

    public sealed class PdfSigner
    {
        internal readonly PdfDigitalId DigitalId;

        public PdfSigner(PdfDigitalId digitalId)
        {
            DigitalId = digitalId;
        }

        public PdfSignatureValidationInfo ValidationInfo { get; set; }

        internal string CertificateName => DigitalId.Chain[0].SubjectDN.GetValueList(Org.BouncyCastle.Asn1.X509.X509Name.CN).FirstOrDefault() ?? DigitalId.Chain[0].SubjectDN.ToString();

        /// <summary>A detached CMS (PKCS #7) SHA-256 signature of the bytes, with the certificates and revocation lists.</summary>
        internal byte[] Sign(byte[] data)
        {
            var generator = new CmsSignedDataGenerator();
            generator.AddSigner(DigitalId.Key, DigitalId.Chain[0], CmsSignedGenerator.DigestSha256);
            var certificates = DigitalId.Chain.Concat(ValidationInfo?.Certificates.Select(certificate => certificate.Inner) ?? Enumerable.Empty<X509Certificate>());
            generator.AddCertificates(CollectionUtilities.CreateStore(certificates.Distinct().ToList()));
            if (ValidationInfo != null)
                generator.AddCrls(CollectionUtilities.CreateStore(ValidationInfo.CertificateRevocationLists.Select(list => new X509CrlParser().ReadCrl(list)).ToList()));
            return generator.Generate(new CmsProcessableByteArray(data), false).GetEncoded();
        }
    }

    /// <summary>Hands PDFsharp's signature handler the signature of the bytes it signs.</summary>
    internal sealed class PdfSignerHandler : IDigitalSigner
    {
        private readonly PdfSigner signer;

        public PdfSignerHandler(PdfSigner signer)
        {
            this.signer = signer;
        }

        public string CertificateName => signer.CertificateName;

        public Task<int> GetSignatureSizeAsync()
        {
            return Task.FromResult(signer.Sign(new byte[0]).Length + 256);
        }

        public Task<byte[]> GetSignatureAsync(Stream stream)
        {
            var data = new byte[stream.Length];
            stream.Position = 0;
            if (stream.Read(data, 0, data.Length) != data.Length) throw new InvalidOperationException("The ranges to sign could not be read whole.");
            return Task.FromResult(signer.Sign(data));
        }
    }
}

namespace GemBox.Pdf.Annotations
{
    public enum PdfTextPlacement
    {
        Bottom
    }

    public enum PdfScaleCondition
    {
        AnisotropicOnlyIfSmaller
    }
}

namespace GemBox.Pdf.Forms
{
    public sealed class PdfInteractiveForm
    {
        internal PdfInteractiveForm(PdfDocument document)
        {
            Fields = new PdfFieldCollection(document);
        }

        public PdfFieldCollection Fields { get; }

        internal PdfSignatureField TakeSignature()
        {
            return Fields.TakeSignature();
        }
    }

    /// <summary>The fields of the file's AcroForm, and the signature fields added since it was loaded.</summary>
    public sealed class PdfFieldCollection : IEnumerable<PdfField>
    {
        private readonly PdfDocument document;
        private readonly List<PdfSignatureField> added = new List<PdfSignatureField>();

        internal PdfFieldCollection(PdfDocument document)
        {
            this.document = document;
        }

        private PS.PdfArray Array => document.Inner.Internals.Catalog.Elements.GetDictionary("/AcroForm")?.Elements.GetArray("/Fields");

        private IEnumerable<PdfField> Loaded()
        {
            var fields = new List<PdfField>();
            var queue = new Queue<PS.PdfItem>(Array?.Elements ?? Enumerable.Empty<PS.PdfItem>());
            while (queue.Count > 0)
            {
                if (!(PdfEmbeddedFiles.Resolve(queue.Dequeue()) is PS.PdfDictionary field)) continue;
                if (field.Elements.ContainsKey("/FT"))
                    fields.Add(field.Elements.GetName("/FT") == "/Sig" ? new PdfSignatureField(document, field) : new PdfField(document, field));
                foreach (var kid in field.Elements.GetArray("/Kids")?.Elements ?? Enumerable.Empty<PS.PdfItem>()) queue.Enqueue(kid);
            }
            return fields;
        }

        public PdfSignatureField AddSignature()
        {
            var field = new PdfSignatureField(document, null);
            added.Add(field);
            return field;
        }

        /// <summary>A visible signature on the page, its lower left corner at (left, bottom) in PDF coordinates.</summary>
        public PdfSignatureField AddSignature(PdfPage page, double left, double bottom, double width, double height)
        {
            var field = AddSignature();
            field.PageIndex = document.PageList.IndexOf(page);
            field.Rectangle = new XRect(left, bottom, width, height);
            return field;
        }

        /// <summary>Takes the field out of the form and its widgets off the pages.</summary>
        public bool Remove(PdfField field)
        {
            if (field.Inner == null) return added.Remove(field as PdfSignatureField);
            var widgets = new HashSet<PS.PdfDictionary> { field.Inner };
            foreach (var kid in field.Inner.Elements.GetArray("/Kids")?.Elements ?? Enumerable.Empty<PS.PdfItem>())
                if (PdfEmbeddedFiles.Resolve(kid) is PS.PdfDictionary widget) widgets.Add(widget);
            var removed = RemoveFrom(Array, widgets);
            var parent = field.Inner.Elements.GetDictionary("/Parent");
            removed |= RemoveFrom(parent?.Elements.GetArray("/Kids"), widgets);
            foreach (var page in document.PageList) RemoveFrom(page.Inner.Elements.GetArray("/Annots"), widgets);
            document.Changed = true;
            return removed;
        }

        private static bool RemoveFrom(PS.PdfArray array, HashSet<PS.PdfDictionary> items)
        {
            if (array == null) return false;
            var found = array.Elements.Where(item => PdfEmbeddedFiles.Resolve(item) is PS.PdfDictionary entry && items.Contains(entry)).ToList();
            foreach (var item in found) array.Elements.Remove(item);
            return found.Count > 0;
        }

        internal PdfSignatureField TakeSignature()
        {
            var field = added.LastOrDefault(candidate => candidate.Signer != null);
            added.Remove(field);
            return field;
        }

        public IEnumerator<PdfField> GetEnumerator() => Loaded().Concat(added).GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public enum PdfFieldType
    {
        Button,
        Text,
        Choice,
        Signature
    }

    public class PdfField
    {
        internal readonly PdfDocument Document;
        internal readonly PS.PdfDictionary Inner;

        internal PdfField(PdfDocument document, PS.PdfDictionary inner)
        {
            Document = document;
            Inner = inner;
        }

        public virtual PdfFieldType FieldType
        {
            get
            {
                switch (Inner.Elements.GetName("/FT"))
                {
                    case "/Btn": return PdfFieldType.Button;
                    case "/Ch": return PdfFieldType.Choice;
                    default: return PdfFieldType.Text;
                }
            }
        }
    }

    public sealed class PdfSignatureField : PdfField
    {
        internal PdfSigner Signer;
        internal int PageIndex;
        internal XRect Rectangle;

        internal PdfSignatureField(PdfDocument document, PS.PdfDictionary inner) : base(document, inner)
        {
        }

        public override PdfFieldType FieldType => PdfFieldType.Signature;

        public PdfSignatureAppearance Appearance { get; } = new PdfSignatureAppearance();

        /// <summary>The signature dictionary of a signed field; setting null takes the signature off.</summary>
        public object Value
        {
            get => Inner == null ? null : PdfEmbeddedFiles.Resolve(Inner.Elements["/V"]);
            set
            {
                if (Inner == null || value != null) return;
                Inner.Elements.Remove("/V");
                Document.Changed = true;
            }
        }

        /// <summary>The document signs the field when it is next saved.</summary>
        public void Sign(PdfSigner signer)
        {
            Signer = signer;
        }

        internal void Apply(PS.PdfDocument document)
        {
            DigitalSignatureHandler.ForDocument(document, new PdfSignerHandler(Signer), new DigitalSignatureOptions
            {
                Reason = Appearance.Reason,
                Location = Appearance.Location,
                PageIndex = PageIndex,
                Rectangle = Rectangle,
                AppearanceHandler = Rectangle.IsEmpty ? null : new AppearanceDrawer(Appearance, Signer.CertificateName)
            });
        }

        /// <summary>Draws the icon above and the signer, reason, location and date below, in the field's rectangle.</summary>
        private sealed class AppearanceDrawer : IAnnotationAppearanceHandler
        {
            private readonly PdfSignatureAppearance appearance;
            private readonly string signer;

            public AppearanceDrawer(PdfSignatureAppearance appearance, string signer)
            {
                this.appearance = appearance;
                this.signer = signer;
            }

            public void DrawAppearance(XGraphics graphics, XRect field)
            {
                var rectangle = new XRect(0, 0, field.Width, field.Height);
                var textHeight = appearance.Icon == null ? rectangle.Height : rectangle.Height * appearance.TextExtent;
                var iconArea = new XRect(rectangle.X, rectangle.Y, rectangle.Width, rectangle.Height - textHeight);
                if (appearance.Icon != null && iconArea.Height > 0)
                {
                    var size = appearance.Icon.Size;
                    var width = Math.Min(size.Width, iconArea.Width);
                    var height = Math.Min(size.Height, iconArea.Height);
                    var x = iconArea.X + (iconArea.Width - width) * appearance.IconAlignment.X;
                    var y = iconArea.Y + (iconArea.Height - height) * (1 - appearance.IconAlignment.Y);
                    using (var image = appearance.Icon.WithOpacity(1)) graphics.DrawImage(image, x, y, width, height);
                }
                var lines = new List<string> { "Digitally signed by " + signer };
                if (!string.IsNullOrEmpty(appearance.Reason)) lines.Add("Reason: " + appearance.Reason);
                if (!string.IsNullOrEmpty(appearance.Location)) lines.Add("Location: " + appearance.Location);
                if (!string.IsNullOrEmpty(appearance.DateFormat)) lines.Add("Date: " + appearance.Date.ToString(appearance.DateFormat));
                var fontName = appearance.Font?.Name ?? "Helvetica";
                var fontSize = appearance.Font != null && appearance.Font.Size > 0 ? appearance.Font.Size : Math.Max(4, Math.Min(10, textHeight / lines.Count / 1.2));
                var font = new XFont(fontName, fontSize);
                var top = rectangle.Bottom - textHeight;
                foreach (var line in lines)
                {
                    graphics.DrawString(line, font, XBrushes.Black, new XRect(rectangle.X, top, rectangle.Width, font.GetHeight()), XStringFormats.TopCenter);
                    top += font.GetHeight();
                }
            }
        }
    }

    public sealed class PdfSignatureAppearance
    {
        internal PdfSignatureAppearance()
        {
        }

        public PdfTextPlacement TextPlacement { get; set; }
        public double TextExtent { get; set; } = 0.5;
        public PdfTextAlignment TextAlignment { get; set; }
        public PdfFont Font { get; set; }
        public string Reason { get; set; }
        public string Location { get; set; }
        public DateTime Date { get; set; } = DateTime.Now;
        public string DateFormat { get; set; } = "yyyy-MM-dd HH:mm:ss";
        public PdfImage Icon { get; set; }
        public PdfScaleCondition IconScaleCondition { get; set; }
        public PdfPoint IconAlignment { get; set; } = new PdfPoint(0.5, 0.5);
    }
}
