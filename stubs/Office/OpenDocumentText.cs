// Part of the Word stand-in: the OpenDocument copy of an opened document, whose page layout and
// pictures Word's PageSetup and InlineShapes read and change before it is exported.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Xml.Linq;

namespace OfficeStandIn
{
    internal class OpenDocumentText
    {
        internal static readonly XNamespace Fo = "urn:oasis:names:tc:opendocument:xmlns:xsl-fo-compatible:1.0";
        internal static readonly XNamespace Style = "urn:oasis:names:tc:opendocument:xmlns:style:1.0";
        internal static readonly XNamespace Svg = "urn:oasis:names:tc:opendocument:xmlns:svg-compatible:1.0";
        internal static readonly XNamespace Draw = "urn:oasis:names:tc:opendocument:xmlns:drawing:1.0";
        internal static readonly XNamespace Text = "urn:oasis:names:tc:opendocument:xmlns:text:1.0";
        internal static readonly XNamespace Office = "urn:oasis:names:tc:opendocument:xmlns:office:1.0";
        private static readonly XNamespace XLink = "http://www.w3.org/1999/xlink";
        private static readonly XNamespace Manifest = "urn:oasis:names:tc:opendocument:xmlns:manifest:1.0";

        public readonly string Path;
        public readonly XDocument Styles;
        public readonly XDocument Content;
        public bool Changed;
        private readonly Dictionary<string, byte[]> pictures = new Dictionary<string, byte[]>();

        public OpenDocumentText(string path)
        {
            Path = path;
            using (var zip = ZipFile.OpenRead(path))
            {
                Styles = XDocument.Load(zip.GetEntry("styles.xml").Open());
                Content = XDocument.Load(zip.GetEntry("content.xml").Open());
            }
            EmbedLinkedPictures();
        }

        /// <summary>Pictures that an HTML page only links are taken into the package, so the copy
        /// stands on its own wherever it is converted.</summary>
        private void EmbedLinkedPictures()
        {
            foreach (XElement image in Content.Descendants(Draw + "image"))
            {
                string link = (string)image.Attribute(XLink + "href");
                if (string.IsNullOrEmpty(link) || link.StartsWith("Pictures/")) continue;
                // Links outside the package are relative to the package taken as a folder (ODF).
                var location = new Uri(new Uri("file://" + System.IO.Path.GetFullPath(Path) + "/"), link);
                if (!location.IsFile || !File.Exists(location.LocalPath)) continue;
                string name = "Pictures/" + Guid.NewGuid().ToString("N") + System.IO.Path.GetExtension(location.LocalPath);
                pictures[name] = File.ReadAllBytes(location.LocalPath);
                image.SetAttributeValue(XLink + "href", name);
                Changed = true;
            }
        }

        public IEnumerable<XElement> PageLayouts => Styles.Descendants(Style + "page-layout-properties");

        public IEnumerable<XElement> PictureFrames =>
            Content.Descendants(Draw + "frame").Where(frame => frame.Element(Draw + "image") != null);

        public void Save()
        {
            if (!Changed) return;
            using (var zip = ZipFile.Open(Path, ZipArchiveMode.Update))
            {
                Write(zip, "styles.xml", Styles);
                Write(zip, "content.xml", Content);
                if (pictures.Count > 0)
                {
                    XDocument manifest;
                    using (var stream = zip.GetEntry("META-INF/manifest.xml").Open()) manifest = XDocument.Load(stream);
                    foreach (var picture in pictures)
                    {
                        using (var stream = zip.CreateEntry(picture.Key).Open()) stream.Write(picture.Value, 0, picture.Value.Length);
                        manifest.Root.Add(new XElement(Manifest + "file-entry", new XAttribute(Manifest + "full-path", picture.Key),
                            new XAttribute(Manifest + "media-type", "")));
                    }
                    Write(zip, "META-INF/manifest.xml", manifest);
                    pictures.Clear();
                }
            }
            Changed = false;
        }

        private static void Write(ZipArchive zip, string name, XDocument document)
        {
            zip.GetEntry(name).Delete();
            using (var stream = zip.CreateEntry(name).Open()) document.Save(stream, SaveOptions.DisableFormatting);
        }

        /// <summary>An ODF length ("21.001cm", "8.5in", "612pt") in points.</summary>
        public static float ToPoints(string length)
        {
            if (string.IsNullOrEmpty(length)) return 0;
            string unit = new string(length.Reverse().TakeWhile(char.IsLetter).Reverse().ToArray());
            float value = float.Parse(length.Substring(0, length.Length - unit.Length), CultureInfo.InvariantCulture);
            switch (unit)
            {
                case "cm": return value * 72f / 2.54f;
                case "mm": return value * 72f / 25.4f;
                case "in": return value * 72f;
                case "pc": return value * 12f;
                case "px": return value * 0.75f;
                default: return value;
            }
        }

        public static string FromPoints(float points) => points.ToString("0.###", CultureInfo.InvariantCulture) + "pt";
    }
}
