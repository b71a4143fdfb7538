// Stand-in for SelectPdf's PDF compressor (namespace SelectPdf.Compressor), over PDFsharp.
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using PdfSharp.Pdf;
using PdfSharp.Pdf.Advanced;
using PdfSharp.Pdf.IO;

namespace SelectPdf.Compressor
{
    public class PdfCompressor : PdfManager
    {
        public PdfCompressionLevel StreamsCompressionLevel { get; set; } = PdfCompressionLevel.Normal;

        /// <summary>Writes the file structure without spacing.</summary>
        public bool StructureCompressionEnabled { get; set; } = true;

        /// <summary>Embedded font programs with the same bytes are kept once.</summary>
        public bool RemoveDuplicateFonts { get; set; } = true;

        /// <summary>Kept only: fonts that PDFsharp writes are subsets already, and it subsets no others.</summary>
        public bool RemoveUnusedFontGlyphs { get; set; } = true;

        /// <summary>JPEG images are encoded again at quality 100 - ImagesCompressionLevel when that makes them smaller.</summary>
        public bool ImagesCompressionEnabled { get; set; }

        public int ImagesCompressionLevel { get; set; } = 50;

        public override void Save(string fileName)
        {
            var pdf = Document.Pdf;
            pdf.Options.Layout = StructureCompressionEnabled ? PdfWriterLayout.Compact : PdfWriterLayout.Standard;
            if (RemoveDuplicateFonts)
            {
                var seen = new Dictionary<string, PdfItem>();
                foreach (var descriptor in pdf.Internals.GetAllObjects().OfType<PdfDictionary>().Where(d => d.Elements.GetName("/Type") == "/FontDescriptor"))
                    foreach (var key in new[] { "/FontFile", "/FontFile2", "/FontFile3" })
                        if ((descriptor.Elements[key] as PdfReference)?.Value is PdfDictionary font && font.Stream != null)
                        {
                            var hash = System.Convert.ToBase64String(System.Security.Cryptography.SHA256.Create().ComputeHash(font.Stream.Value));
                            if (seen.TryGetValue(hash, out var first))
                                descriptor.Elements[key] = first;
                            else
                                seen[hash] = descriptor.Elements[key];
                        }
            }
            if (ImagesCompressionEnabled)
                foreach (var image in pdf.Internals.GetAllObjects().OfType<PdfDictionary>().Where(d => d.Elements.GetName("/Subtype") == "/Image" && d.Elements.GetName("/Filter") == "/DCTDecode"))
                {
                    var encoded = new MemoryStream();
                    using (var bitmap = Image.FromStream(new MemoryStream(image.Stream.Value)))
                        bitmap.Save(encoded, ImageCodecInfo.GetImageEncoders().First(encoder => encoder.FormatID == ImageFormat.Jpeg.Guid),
                            new EncoderParameters(1) { Param = { [0] = new EncoderParameter(Encoder.Quality, (long)(100 - ImagesCompressionLevel)) } });
                    if (encoded.Length < image.Stream.Length)
                    {
                        image.Stream.Value = encoded.ToArray();
                        image.Elements.SetInteger("/Length", (int)encoded.Length);
                    }
                }
            CompressStreams(pdf, StreamsCompressionLevel);
            base.Save(fileName);
        }

        /// <summary>Flate-compresses every stream but images again at the level asked, or leaves them all uncompressed.</summary>
        internal static void CompressStreams(PdfSharp.Pdf.PdfDocument pdf, PdfCompressionLevel level)
        {
            if (level == PdfCompressionLevel.Normal)
                return;
            pdf.Options.NoCompression = level == PdfCompressionLevel.NoCompression;
            pdf.Options.FlateEncodeMode = level == PdfCompressionLevel.Best ? PdfFlateEncodeMode.BestCompression : PdfFlateEncodeMode.Default;
            foreach (var dictionary in pdf.Internals.GetAllObjects().OfType<PdfDictionary>())
                if (dictionary.Stream != null && dictionary.Elements.GetName("/Subtype") != "/Image" && dictionary.Stream.TryUnfilter() && level == PdfCompressionLevel.Best)
                    dictionary.Stream.Zip();
        }
    }
}
